' Shows the variables of an ELF symbol list in a grid so the user can pick one or more, and hands
' the picked rows back through My_Record and My_RecordsCount. CaricaValoriElfici copies the
' variables whose addresses fall between MinVarAddress and MaxVarAddress into
' My_Dataset.Tables(0). When ELFSC2File is set, VerificaNomiUsati then marks the rows whose names
' are already keys in the device tables. rappresentazione binds the grid to a filtered, sorted
' view of that table and shows, names and sizes the columns. Each option checkbox stores its state
' in a My_ flag and reloads everything, with EventsAreAllowed cleared meanwhile so the reload
' cannot start another one.
Imports RenmeLor.RenmeLorModule
Imports System.Windows.Forms.DataGridView
Imports GallaNor.ECTGenericFileSystemUtils
Imports CalneZa
Imports ZalreTra.FormCRC
Imports ValnoTix
Imports System.ComponentModel
Imports GallaNor.FilterGrid
Imports DevComponents
Imports IxdeLio.VariableDefinition
Imports IxdeLio.FileDefinition
Imports TorriRix
Imports lib_a2lgen_DN
Imports TALDARIO

Namespace IxdeLio
Public Class FrmListaOggettiELF
    ''' <summary>
    ''' True once VerificaNomiUsati has marked the current rows; the checkbox handlers clear it
    ''' before reloading so the marks are worked out again.
    ''' </summary>
    Private CollectionsIsInitialized As Boolean = False

    ''' <summary>
    ''' Gate for the checkbox handlers, set only when the form becomes visible, so the Set methods
    ''' and the reloads can change the checkboxes without starting a reload.
    ''' </summary>
    Public EventsAreAllowed As Boolean = False
    Public My_CompleteArrays As Boolean
    Public My_ShowAllExistingItems As Boolean
    Public My_ShowStaticVariables As Boolean
    Public My_ShowStructuredVariablesAsArrays As Boolean
    Public My_MultiSelectFlag As Boolean
    ''' <summary>
    ''' Each row pairs a column name (index 0) with the header text to show for it (index 1);
    ''' columns not listed stay hidden.
    ''' </summary>
    Public My_ElfColumnsToShow(,) As String
    Public My_ColumnNameToSort As String
    ''' <summary>
    ''' Its first table must already hold the grid's columns, such as _isUsed, Static, Module,
    ''' Function, Name, FullName and StructuredVariables, before any load.
    ''' </summary>
    Public My_Dataset As DataSet = New DataSet()
    Public My_Rowfilter As String
    ''' <summary>
    ''' Output for the caller: the DataRows selected when the form closed, or Nothing when it was
    ''' left with Escape or Close.
    ''' </summary>
    Public My_Record() As DataRow
    Public My_RecordsCount As Integer
    Public My_ElementToFindField As String
    ''' <summary>
    ''' Value to look for in column My_ElementToFindField on the next paint; it is cleared after one
    ''' try.
    ''' </summary>
    Public My_ElementToFind As String
    ''' <summary>The addresses of the variables listed, both ends included.</summary>
    Public MinVarAddress As ULong = 0
    Public MaxVarAddress As ULong = ULong.MaxValue
    ''' <summary>The device table the chosen variables go into (its FactoryName column); Nothing: none.</summary>
    Public ELFSC2File As DataTable

    ''' <summary>
    ''' Binding source between the grid and the table's DefaultView, made again by each
    ''' rappresentazione call.
    ''' </summary>
    Private ZZ1 As BindingSource

#Region "Form Events"

    ''' <summary>
    ''' Runs after the form has closed, so the caller must read My_Record and My_RecordsCount before
    ''' this form is used again.
    ''' </summary>
    Private Sub FrmListaOggettiELF_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        ZZ1.Dispose()

        Me.Dispose()

    End Sub

    'che aggiunge la gestione del tasto Escape
    Private Sub FrmListaStringhe_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        ' Escape leaves with no selection; KeyPreview is set in CaricaValoriElfici so the form
        ' sees the key before the grid does.
        Select Case KeyCode
            Case System.Windows.Forms.Keys.Escape
                uscita_frmListaStringhePlain()
        End Select

    End Sub

    ''' <summary>
    ''' Writes the checkbox only when it differs from the flag, because each write raises
    ''' CheckedChanged, and that reloads the list once EventsAreAllowed is True.
    ''' </summary>
    Public Sub SetShowAllExistingItems()

        If ShowAllExistingItems.CheckState <> BoolToInt01(My_ShowAllExistingItems) Then
            ShowAllExistingItems.CheckState = BoolToInt01(My_ShowAllExistingItems)
        End If

    End Sub

    ''' <summary>
    ''' Also shows ContenitoreQelementi only when the complete-arrays view is off, as the ALLVALUES
    ''' handler does.
    ''' </summary>
    Public Sub SetAllValues()

        If ALLVALUES.CheckState <> BoolToInt01(My_CompleteArrays) Then
            ALLVALUES.CheckState = BoolToInt01(My_CompleteArrays)
            ContenitoreQelementi.Visible = Not (ALLVALUES.Checked)
        End If

    End Sub

    Public Sub SetStaticVariables()

        If staticVariables.CheckState <> BoolToInt01(My_ShowStaticVariables) Then
            staticVariables.CheckState = BoolToInt01(My_ShowStaticVariables)
        End If

    End Sub

    Public Sub SetStructuredVariablesAsArrays()

        If StructuredVariablesAsArrays.CheckState <> BoolToInt01(My_ShowStructuredVariablesAsArrays) Then
            StructuredVariablesAsArrays.CheckState = BoolToInt01(My_ShowStructuredVariablesAsArrays)
        End If

    End Sub


    ''' <summary>
    ''' Reloads My_Dataset.Tables(0) from one of the two variable lists, marks the used names and
    ''' binds the grid again. Only variables with MinVarAddress &lt;= address &lt;= MaxVarAddress
    ''' are kept; with the default bounds 0 and ULong.MaxValue every variable passes.
    ''' </summary>
    Public Sub CaricaValoriElfici()
        Dim I As Integer
        Dim TC As Long = My.Computer.Clock.TickCount
        Dim firstTC As Long = TC
        Dim OldCursor As System.Windows.Forms.Cursor

        Dim CountVarOriginaleCompatta As Integer
        Dim CountVarOriginale As Integer

        OldCursor = System.Windows.Forms.Cursor.Current
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' stoppo la generazione di eventi provocati da scorrimento righe DataGrid, combo e campi data
        Me.Enabled = False

        ' disabilito il datagrid (qui ci sono problemi)
        ' altrimenti mi da errore alla riga Me.ds.Clear() 
        Me.valori_discreti.Visible = False
        ' The grid and the binding source are cut loose from the table before its rows are cleared
        ' below.
        Me.valori_discreti.DataSource = Nothing
        If ZZ1 IsNot Nothing Then
            If ZZ1.DataSource IsNot Nothing Then
                ZZ1.DataSource = Nothing
            End If
            ZZ1 = Nothing
        End If

        ' Removes the earlier rows, so the _isUsed marks set by an earlier VerificaNomiUsati are
        ' lost as well.
        My_Dataset.Tables(0).Rows.Clear()
        ' The compact list fills its twelfth value with True, while the complete list takes it
        ' from ListaVariabiliElfOriginaleFirstArray at the same index. Both lists add the byte
        ' size twice and the address as "0x" followed by its hex text.
        If Not My_CompleteArrays Then
            For I = 0 To ElfClassObject.ListaVariabiliElfOriginaleCompatta.Length - 1
                If (ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.Address >= MinVarAddress And ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.Address <= MaxVarAddress) Then
                    My_Dataset.Tables(0).Rows.Add(False, 0, "", Int01ToBool(ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.flagStatic), ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.moduleName, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.functionName, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.MyCleanName, "0x" & FixedSizeAddressHex(CULng(ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.Address), 4), ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.byteSize, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.byteSize, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.flagELFVarType, True, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.DaDll.Name, ElfClassObject.ListaVariabiliElfOriginaleCompatta(I).oggettobase.StructuredVarArray)
                End If
            Next
        Else
            For I = 0 To ElfClassObject.ListaVariabiliElfOriginale.Length - 1
                If (ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.Address >= MinVarAddress And ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.Address <= MaxVarAddress) Then
                    My_Dataset.Tables(0).Rows.Add(False, 0, "", Int01ToBool(ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.flagStatic), ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.moduleName, ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.functionName, ElfClassObject.ListaVariabiliElfOriginale(I).MyCleanName, "0x" & FixedSizeAddressHex(CULng(ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.Address), 4), ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.byteSize, ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.byteSize, ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.flagELFVarType, ElfClassObject.ListaVariabiliElfOriginaleFirstArray(I), ElfClassObject.ListaVariabiliElfOriginale(I).DaDll.Name, ElfClassObject.ListaVariabiliElfOriginale(I).StructuredVarArray)
                End If
            Next
        End If
        ' Does nothing unless CollectionsIsInitialized is False, so callers that want the marks
        ' worked out again must clear it first, as the checkbox handlers do.
        VerificaNomiUsati()

        TC = My.Computer.Clock.TickCount
        firstTC = TC
        CountVarOriginaleCompatta = ElfClassObject.ListaVariabiliElfOriginaleCompatta.Length
        CountVarOriginale = ElfClassObject.ListaVariabiliElfOriginale.Length
        ' Makes a new binding source and filters the rows just loaded.
        rappresentazione()
        Me.My_Record = Nothing
        Me.KeyPreview = True

        ' These counts are the full lengths of both lists, whatever mode or address range is in
        ' use; Str puts a leading space before a positive number.
        Me.MOQ.Text = Str(CountVarOriginaleCompatta)
        Me.AOQ.Text = Str(CountVarOriginale)

        ' riabilito il datagrid
        Me.valori_discreti.Visible = True

        ' riattivo gli eventi sul datagrid, combo e campi data
        Me.Enabled = True
        System.Windows.Forms.Cursor.Current = OldCursor
        TC = My.Computer.Clock.TickCount
        firstTC = TC

    End Sub

    ''' <summary>
    ''' Writes back the same Cancel value, so this handler does not change whether the form closes.
    ''' </summary>
    Private Sub FrmListaOggettiELF_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim Cancel As Boolean = eventArgs.Cancel
        Dim UnloadMode As System.Windows.Forms.CloseReason = eventArgs.CloseReason

        eventArgs.Cancel = Cancel
    End Sub

    Private Sub FrmListaStringhe_KeyPress(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Dim KeyAscii As Integer = AscW(eventArgs.KeyChar)

        Select Case KeyAscii
            ' Keys.Escape is 27, the same as the ASCII code of the Escape character, so this
            ' catches Escape as a typed key too.
            Case System.Windows.Forms.Keys.Escape
                uscita_frmListaStringhePlain()
        End Select

        eventArgs.KeyChar = ChrW(KeyAscii)
        If KeyAscii = 0 Then eventArgs.Handled = True
    End Sub

#End Region

#Region "Control Events"

    Private Sub valori_discreti_DblClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles valori_discreti.DoubleClick
        Dim ClickPoint As System.Drawing.Point = valori_discreti.PointToClient(New System.Drawing.Point(Control.MousePosition.X, Control.MousePosition.Y))
        Dim HitInfo As DataGridView.HitTestInfo = valori_discreti.HitTest(ClickPoint.X, ClickPoint.Y)
        ' RowIndex is negative when the click falls on a header or an empty area, and then nothing
        ' is chosen.
        If Not HitInfo.RowIndex < 0 Then
            ' With multiselect off, exactly one row must be selected; with it on, any selection is
            ' returned, even an empty one.
            If valori_discreti.SelectedRows.Count = 1 Or My_MultiSelectFlag Then
                GetRecord()
                Me.Close()
            End If
        End If
    End Sub

    Private Sub valori_discreti_Sorted(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles valori_discreti.Sorted
        If Not EventsAreAllowed Then Exit Sub
    End Sub

#End Region

#Region "User Defined Functions"

    ''' <summary>
    ''' Leaves with no result: the caller sees My_Record Nothing and a count of 0.
    ''' </summary>
    Public Sub uscita_frmListaStringhePlain()
        Me.My_Record = Nothing
        My_RecordsCount = 0
        Me.Close()  'hide the form
    End Sub

    ''' <summary>
    ''' Returns the current selection; if GetRecord throws, the error is only logged and the form
    ''' still closes.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_0.Click
        Try
            GetRecord()
        Catch
            SuperDebugPrint("catch")
        End Try
        Me.Close()  'hide the form
    End Sub

    Private Sub cmdClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles _cmd_1.Click
        uscita_frmListaStringhePlain()
    End Sub


    ''' <summary>
    ''' Copies the grid's selected rows into My_Record in the order of SelectedRows. With no rows
    ''' selected, ReDim to -1 gives an empty array and a count of 0. The DirectCast holds because
    ''' the grid is bound, through ZZ1, to a DataView.
    ''' </summary>
    Public Sub GetRecord()
        Dim i As Integer
        Dim CurrentRowData As DataRowView

        ReDim My_Record(valori_discreti.SelectedRows.Count - 1)
        i = -1
        For Each row As DataGridViewRow In valori_discreti.SelectedRows
            CurrentRowData = DirectCast(row.DataBoundItem, DataRowView)
            i = i + 1
            My_Record(i) = CurrentRowData.Row
        Next

        My_RecordsCount = valori_discreti.SelectedRows.Count

    End Sub

    ''' <summary>
    ''' Switching this option chooses the other source list, so the whole table is rebuilt rather
    ''' than just filtered again.
    ''' </summary>
    Private Sub ALLVALUES_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ALLVALUES.CheckedChanged

        If Not EventsAreAllowed Then Exit Sub
        ContenitoreQelementi.Visible = Not (ALLVALUES.Checked)
        ' A CheckState of Checked (1) becomes True and Unchecked (0) becomes False.
        My_CompleteArrays = ALLVALUES.CheckState
        Me.valori_discreti.Visible = False
        Me.valori_discreti.DataSource = Nothing
        Me.valori_discreti.Rows.Clear()
        ZZ1.DataSource = Nothing
        ZZ1 = Nothing
        CollectionsIsInitialized = False
        ' Turned off while reloading so that checkbox writes made during the reload do not start a
        ' second one.
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        Me.valori_discreti.Visible = True

    End Sub

    ''' <summary>
    ''' The options that depend on the device table are hidden when there is none;
    ''' StructuredVariablesAsArrays is hidden in both cases.
    ''' </summary>
    Private Sub frmVarEdit_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.ricercato.Tooltip = SearchToolTipText
        SetModaleFromParent(Me)

        If ELFSC2File Is Nothing Then
            ShowAllExistingItems.Visible = False
            staticVariables.Visible = False
            StructuredVariablesAsArrays.Visible = False
        Else
            ShowAllExistingItems.Visible = True
            staticVariables.Visible = True
            StructuredVariablesAsArrays.Visible = False
        End If

    End Sub

    Private Sub FrmListaOggettiELF_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged

        ' Handlers stay off until this point, so settings made before showing do not reload.
        If Me.Visible Then
            EventsAreAllowed = True
            ' The grid makes its columns again once it is shown: they are shown, named and sized again.
            If ZZ1 IsNot Nothing Then rappresentazione()
        End If

    End Sub

    ''' <summary>
    ''' Marks a row as used when its name is a key in a dictionary filled from FactoryName columns.
    ''' Static rows are looked up by FullName and others by Name; for example, a non-static row
    ''' named "Speed" gets _isUsed = True when "Speed" is a key.
    ''' </summary>
    Public Sub VerificaNomiUsati()
        Dim I As Integer
        Dim TC As Long
        Dim FirstTC As Long
        Dim MyChannelsHashSet As Dictionary(Of String, String)
        ' Skipped when the marks are already set for these rows, or when there is no device table
        ' to compare with.
        If CollectionsIsInitialized = True Then
            Exit Sub
        End If
        If ELFSC2File Is Nothing Then
            Exit Sub
        End If
        TC = My.Computer.Clock.TickCount
        FirstTC = TC
        MyChannelsHashSet = New Dictionary(Of String, String)

        ' With the option on, names come from the seven device tables; otherwise they come only
        ' from ELFSC2File.
        If My_ShowAllExistingItems Then
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("Channels"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationLimits"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationValues"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationCurves"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationMaps"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationCuboids"), "FactoryName", False)
            CreateUnorderedKeyCollection(MyChannelsHashSet, DeviceDataSet.Tables("CalibrationSharedAxes"), "FactoryName", False)
        Else
            CreateUnorderedKeyCollection(MyChannelsHashSet, ELFSC2File, "FactoryName", False)
        End If

        TC = My.Computer.Clock.TickCount
        FirstTC = TC
        For I = 0 To My_Dataset.Tables(0).Rows.Count - 1
            ' Static is read as a Boolean here; it was filled from flagStatic through Int01ToBool
            ' when the row was added.
            If My_Dataset.Tables(0).Rows(I).Item("Static") Then
                If MyChannelsHashSet.ContainsKey(My_Dataset.Tables(0).Rows(I).Item("FullName")) Then
                    My_Dataset.Tables(0).Rows(I).Item("_isUsed") = True
                End If
            Else
                If MyChannelsHashSet.ContainsKey(My_Dataset.Tables(0).Rows(I).Item("Name")) Then
                    My_Dataset.Tables(0).Rows(I).Item("_isUsed") = True
                End If
            End If

        Next
        TC = My.Computer.Clock.TickCount
        FirstTC = TC

        ' Left unchanged by the early exits, so the marks are worked out only once per reload.
        CollectionsIsInitialized = True
    End Sub

#End Region

#Region "RowChanged Control Event"

    ''' <summary>
    ''' Runs on every paint, but My_ElementToFind is cleared at the end, so the search for the
    ''' preset value happens once. It selects and scrolls to the first row whose cell in the named
    ''' column equals it exactly.
    ''' </summary>
    Private Sub ValoriDiscreti_Find(ByVal eventSender As System.Object, ByVal eventArgs As PaintEventArgs) Handles Me.Paint
        Dim I As Integer

        If Not My_ElementToFind Is Nothing And Not My_ElementToFindField Is Nothing Then
            For I = 0 To Me.valori_discreti.Rows.Count - 1
                Dim MyRow As System.Windows.Forms.DataGridViewRow = Me.valori_discreti.Rows(I)
                If CStr(MyRow.Cells(My_ElementToFindField).Value) = My_ElementToFind Then
                    Me.valori_discreti.FirstDisplayedScrollingRowIndex = I
                    Me.valori_discreti.Rows(I).Selected = True
                    Exit For
                End If
            Next
        End If

        ' Cleared even when nothing matched, so a failed search is not tried again on the next
        ' paint.
        My_ElementToFind = Nothing
    End Sub

#End Region

    ''' <summary>
    ''' Changes which names count as used, so the marks must be worked out again; that is why
    ''' CollectionsIsInitialized is cleared before the reload.
    ''' </summary>
    Private Sub ShowAllExistingItems_CheckedChanged(sender As Object, e As EventArgs) Handles ShowAllExistingItems.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub
        My_ShowAllExistingItems = ShowAllExistingItems.CheckState
        Me.valori_discreti.Visible = False
        Me.valori_discreti.DataSource = Nothing
        Me.valori_discreti.Rows.Clear()
        ZZ1.DataSource = Nothing
        ZZ1 = Nothing
        CollectionsIsInitialized = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        Me.valori_discreti.Visible = True
    End Sub

    ''' <summary>
    ''' Binds the grid to the table's DefaultView. The filter restarts from My_Rowfilter on each
    ''' call, so the extra conditions never pile up. With My_Rowfilter "Size &gt; 4" and both flags
    ''' False the filter becomes "(Size &gt; 4) AND (Static = false) AND (StructuredVariables =
    ''' false)".
    ''' </summary>
    Public Sub rappresentazione()
        Dim I As Integer

        Dim TC As Long = My.Computer.Clock.TickCount
        Dim FirstTC As Long = TC

        Dim DV1 As DataView
        DV1 = My_Dataset.Tables(0).DefaultView
        ' An empty sort name keeps whatever sort the view already had.
        If My_ColumnNameToSort <> "" Then
            DV1.Sort = My_ColumnNameToSort
        End If
        If My_Rowfilter <> "" Then
            DV1.RowFilter = "(" & My_Rowfilter & ")"
        Else
            DV1.RowFilter = My_Rowfilter
        End If

        ' Static rows are filtered out unless the static option is on; below, the same is done for
        ' structured variables.
        If My_ShowStaticVariables = False Then
            If Not DV1.RowFilter = "" Then
                DV1.RowFilter = DV1.RowFilter & " AND (" & "Static = false)"
            Else
                DV1.RowFilter = "(Static = false)"
            End If
        End If

        If My_ShowStructuredVariablesAsArrays = False Then
            If Not DV1.RowFilter = "" Then
                DV1.RowFilter = DV1.RowFilter & " AND (" & "StructuredVariables = false)"
            Else
                DV1.RowFilter = "(StructuredVariables = false)"
            End If
        End If

        ' A new binding source on each call; the checkbox handlers and CaricaValoriElfici release
        ' the old one first.
        ZZ1 = New BindingSource With {.DataSource = DV1}

        valori_discreti.DataSource = ZZ1
        ' in questa parte di codice gestisco tutto in maniera dinamica
        ' potrei anche dichiarare tutte le colonne e specificare cosa fare per ognuna di loro (Discreti, analogici, stringa, multistringa, colori...)
        TC = My.Computer.Clock.TickCount

        FirstTC = TC

        ' Every column is first hidden and then shown again only if My_ElfColumnsToShow lists it,
        ' taking its header from the second entry of that row.
        For I = 0 To Me.valori_discreti.Columns.Count - 1
            Me.valori_discreti.Columns(I).Visible = False
            For IFL = 0 To UBound(My_ElfColumnsToShow, 1)
                If My_ElfColumnsToShow(IFL, 0) = Me.valori_discreti.Columns(I).Name Then
                    Me.valori_discreti.Columns(I).HeaderText = My_ElfColumnsToShow(IFL, 1)

                    ' Livello gets a header and a width but always stays hidden.
                    If Me.valori_discreti.Columns(I).Name = "Livello" Then
                        Me.valori_discreti.Columns(I).Visible = False
                    Else
                        Me.valori_discreti.Columns(I).Visible = True
                    End If

                    Select Case Me.valori_discreti.Columns(I).Name

                        Case "Livello"
                            Me.valori_discreti.Columns(I).Width = 35

                        Case "Name"
                            Me.valori_discreti.Columns(I).Width = 300

                        Case "Address"
                            Me.valori_discreti.Columns(I).Width = 80

                        Case "Size"
                            Me.valori_discreti.Columns(I).Width = 80

                        Case "Static"
                            Me.valori_discreti.Columns(I).Visible = True
                            Me.valori_discreti.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader

                        Case "StructuredVariables"
                            Me.valori_discreti.Columns(I).Visible = True
                            Me.valori_discreti.Columns(I).AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader

                        Case Else

                    End Select
                End If
            Next
        Next
        ' These lookups by name need the table to have the columns _isUsed, Static, Module,
        ' Function and StructuredVariables. They run after the loop, so they override what it set.
        If ELFSC2File Is Nothing Then
            Me.valori_discreti.Columns("_isUsed").Visible = False
        Else
            Me.valori_discreti.Columns("_isUsed").DisplayIndex = 0
            Me.valori_discreti.Columns("_isUsed").ReadOnly = True
            Me.valori_discreti.Columns("_isUsed").AutoSizeMode = DataGridViewAutoSizeColumnMode.ColumnHeader
            Me.valori_discreti.Columns("_isUsed").Visible = True
        End If
        ' Module and Function are only of interest for static variables, so they follow the same
        ' flag.
        Me.valori_discreti.Columns("Static").Visible = My_ShowStaticVariables
        Me.valori_discreti.Columns("Module").Visible = My_ShowStaticVariables
        Me.valori_discreti.Columns("Function").Visible = My_ShowStaticVariables
        Me.valori_discreti.Columns("StructuredVariables").Visible = My_ShowStructuredVariablesAsArrays

        ' The grid's multiselect follows My_MultiSelectFlag, which the double-click check also
        ' reads.
        Me.valori_discreti.MultiSelect = My_MultiSelectFlag
        TC = My.Computer.Clock.TickCount

        FirstTC = TC
    End Sub

#Region "Checkbox"

    ''' <summary>
    ''' The static flag changes the row filter and which columns are visible, so the grid is rebuilt
    ''' with the same guarded reload as the other options.
    ''' </summary>
    Private Sub staticVariables_CheckedChanged(sender As Object, e As EventArgs) Handles staticVariables.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub
        My_ShowStaticVariables = staticVariables.CheckState
        Me.valori_discreti.Visible = False
        Me.valori_discreti.DataSource = Nothing
        Me.valori_discreti.Rows.Clear()
        ZZ1.DataSource = Nothing
        ZZ1 = Nothing
        CollectionsIsInitialized = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        Me.valori_discreti.Visible = True
    End Sub

#End Region


#Region "Formbar"

    Private Sub FormBar1_OnMoreOptionsOpened(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Exit Sub

    End Sub

    ''' <summary>
    ''' Closes this form once the application is shutting down; any error from Close is ignored.
    ''' </summary>
    Private Sub dataViewTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerChiusura.Tick
        If ClosingApplication Then
            Try
                Me.Close()
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "griglia"

    Private Sub valori_discreti_CreateControl(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ricercato_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ricercato.KeyDown
        Dim FoundRow As Integer = -1

        Select Case e.KeyCode
            Case 13 'Verify If Enter Was Pressed
                Dim CurrentRow As Integer
                If Not Me.valori_discreti.CurrentCell Is Nothing Then
                    CurrentRow = Me.valori_discreti.CurrentCell.RowIndex
                Else
                    CurrentRow = 0
                End If
                ' The text is trimmed and upper-cased, and the Like test upper-cases each name
                ' too, so the search ignores case.
                Dim ToFind As String = LikeStringWildcardsPlain(UCase(Trim(Me.ricercato.Text)))
                Dim Fondorow As Integer
                ' The search starts just after the current row and wraps round. For example, with
                ' 10 rows and current row 5, it checks rows 6 to 9 and then 0 to 5. With no
                ' current cell it starts after row 0.
                For Fondorow = (CurrentRow + 1) To (Me.valori_discreti.Rows.Count - 1)
                    If UCase(CStr(Me.valori_discreti.Rows(Fondorow).Cells("Name").Value)) Like ToFind Then
                        FoundRow = Fondorow
                        Exit For
                    End If
                Next
                If FoundRow < 0 Then
                    For Fondorow = 0 To CurrentRow
                        ' Keeps an empty grid from reading row 0 when CurrentRow is 0.
                        If Me.valori_discreti.Rows.Count > 0 Then
                            If UCase(CStr(Me.valori_discreti.Rows(Fondorow).Cells("Name").Value)) Like ToFind Then
                                FoundRow = Fondorow
                                Exit For
                            End If
                        End If
                    Next
                End If
                If FoundRow >= 0 Then
                    If Me.valori_discreti.Rows.Count > 0 Then
                        ' Setting the current cell moves the selection and scrolls the grid to the
                        ' row found.
                        Me.valori_discreti.CurrentCell = Me.valori_discreti.Rows(FoundRow).Cells(Me.valori_discreti.FirstDisplayedScrollingColumnIndex)
                    End If
                Else
                    Exit Sub
                End If
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' Same guarded reload as the other options: the flag changes the row filter and whether
    ''' StructuredVariables is shown.
    ''' </summary>
    Private Sub StructuredVariablesAsArrays_CheckedChanged(sender As Object, e As EventArgs) Handles StructuredVariablesAsArrays.CheckedChanged
        If Not EventsAreAllowed Then Exit Sub
        My_ShowStructuredVariablesAsArrays = StructuredVariablesAsArrays.CheckState
        Me.valori_discreti.Visible = False
        Me.valori_discreti.DataSource = Nothing
        Me.valori_discreti.Rows.Clear()
        ZZ1.DataSource = Nothing
        ZZ1 = Nothing
        CollectionsIsInitialized = False
        EventsAreAllowed = False
        CaricaValoriElfici()
        EventsAreAllowed = True
        Me.valori_discreti.Visible = True
    End Sub

End Class
End Namespace
