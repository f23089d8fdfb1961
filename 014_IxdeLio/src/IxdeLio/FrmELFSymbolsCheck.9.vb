' Code-behind for a form that searches ELF symbols and edits the type and size of the calibration
' object in the current row. It lists matches in one or two tabs depending on the search mode. Two
' persistent list controls are moved between rebuilt tab pages by the mode handlers. Array size is
' derived from the element size times the portion scrollbar and compared with the row's stored
' byte count. The type combo is refilled per table and byte width, and the layout widths and
' breakpoint counters follow the table and the selected type. Much of the state lives in shared
' objects such as globale, CurrentTable and CurrentTableGrid.
Imports CalneZa.EvneZa
Imports CalneZa
Imports DorroLio
Imports DorroLio.ECTDbModule
Imports DorroLio.ECTItemsCollections
Imports ECT.CalibrationData
Imports GallaNor.ECTDataColumns
Imports DorroLio.DataSet_ELF
Imports ValnoTix.ECTExplorerBarCategoryItem
Imports ValnoTix.ValnoTix
Imports DevComponents.Editors
Imports a2lgen_DN
Imports RemoteDeviceManagementStartStop
Imports ECTTabOrder
Imports DevComponents.DotNetBar
Imports DevComponents.Collections

Namespace IxdeLio
Partial Public Class FrmELFSymbolsCheck
    Inherits Form

    ''' <summary>
    ''' Factory names of CurrentTable, copied row by row when the form is built, so rows added to
    ''' the table later are not in this list.
    ''' </summary>
    Dim _lfn As List(Of String)
    Private _useMaxSizeChanged As Boolean 'ricorda UseMaxSize check status
    Private _sizeChanged As Boolean 'ricorda che SizeLab.Text è stato modificato
    Dim _changingSearchMode As Boolean 'evita che la modalità di ricerca impatti in modo anomalo sui timer del codesearch durante il cambio modalità
    ''' <summary>
    ''' Both list controls are created once with the form and never recreated; the search-mode
    ''' handlers only detach them from old tab pages and attach them to new ones, so any state they
    ''' hold survives a mode switch.
    ''' </summary>
    Private ListaStrutturatainVB6 As New ListaVariabiliElfe
    Private ListaComplessainVB6 As New ListaVariabiliElfe
    Private _arrayIndexes() As Integer

    Public Sub New()
        InitializeComponent()
        AddHandler RICERCATO.Control.PreviewKeyDown, AddressOf SearchText_PreviewKeyDown
        RICERCATO.ToolTipText = SearchToolTipText
        ' Starts as a one-element array (upper bound 0), so index 0 is always valid before
        ' anything resizes it.
        _arrayIndexes = New Integer(0) {}
        RicercatoIcon.ToolTipText = GetLangItem(Me.Name, "SearchText", Nothing)
        _lfn = New List(Of String)
        ' Reads the FactoryName cell of every row with CStr, so it expects a non-null value in
        ' each row.
        For m As Integer = 0 To CurrentTable.Rows.Count - 1
            _lfn.Add(CStr(CurrentTable.Rows(m)("FactoryName")))
        Next
        Carico_lingua_form(SharedVars.ApplicationMenu, SharedVars.Extern_LinguaSel, Me, "frmELFSymbolsCheck", True)
    End Sub

#Region " Search "
    Private Sub RealTimeSearch_CheckedChanged(sender As Object, e As EventArgs) Handles RealTimeSearch.CheckedChanged
        If RealTimeSearch.Checked Then
            ' The flag is persisted as the framework's "True"/"False" text wrapped in a JalroTec
            ' value, not as a Boolean.
            ApplicationLevelSettingsObj.SetGeneralSetting("RealTimeSearch", New JalroTec(Boolean.TrueString))
            RealTimeSearchEnabled = True
            Dim s As String = NewName.Text
            ' Turning real-time search on re-runs the search at once with the current name text;
            ' turning it off leaves the shown results as they are.
            AggiornaListaVariabili(s, False)
        Else
            ApplicationLevelSettingsObj.SetGeneralSetting("RealTimeSearch", New JalroTec(Boolean.FalseString))
            RealTimeSearchEnabled = False
        End If
    End Sub
    Private Sub SearchModeRegExp_CheckedChanged(sender As Object, e As EventArgs) Handles SearchModeRegExp.CheckedChanged
        If SearchModeRegExp.Checked Then
            ' The flag is raised for the whole tab rebuild so the code-search timers can ignore
            ' the selection and control events the rebuild fires; it is lowered only after the UI
            ' refresh.
            _changingSearchMode = True
            ' The list controls are detached from the old pages before the pages are dropped, so
            ' the same instances can be re-added to the new page.
            ListsTabControl.TabPages(1).Controls.Clear()
            ListsTabControl.TabPages(0).Controls.Clear()
            ListsTabControl.TabPages.Clear()
            ' The first argument becomes the page's Name; "Completa" and "Strutturata" are the
            ' keys the visibility checks below compare against, so they must not be localised.
            ListsTabControl.TabPages.Add("Completa", GetLangItem("frmELFSymbolsCheck", "TAB1", Nothing))
            ' In regular-expression mode only the complete list is shown, now as page 0.
            ListsTabControl.TabPages(0).Controls.Add(ListaComplessainVB6)
            ListaComplessainVB6.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)
            _changingSearchMode = False
            ToolTip1.SetToolTip(NewName, GetLangItem("ToolTip", "REGULAREXPRESSION", Nothing))
        End If
    End Sub
    Private Sub SearchModePrefix_CheckedChanged(sender As Object, e As EventArgs) Handles SearchModePrefix.CheckedChanged
        If SearchModePrefix.Checked Then
            _changingSearchMode = True
            ' Only page 0's controls are cleared here before all pages are removed.
            ListsTabControl.TabPages(0).Controls.Clear()
            ListsTabControl.TabPages.Clear()
            ' Order matters: the structured list must be page 0 and the complete list page 1,
            ' matching the index-based Clear calls in the regular-expression handler.
            ListsTabControl.TabPages.Add("Strutturata", GetLangItem("frmELFSymbolsCheck", "TAB0", Nothing))
            ListsTabControl.TabPages.Add("Completa", GetLangItem("frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(ListaStrutturatainVB6)
            ListaStrutturatainVB6.Dock = DockStyle.Fill
            ListsTabControl.TabPages(1).Controls.Add(ListaComplessainVB6)
            ListaComplessainVB6.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)
            _changingSearchMode = False
            ToolTip1.SetToolTip(NewName, GetLangItem("ToolTip", "PREFIX", Nothing))
        End If
    End Sub
#End Region

#Region " ARRAY ELEMENT SIZE CONTROL"
    Private Sub frmELFSymbolsCheck_UseMaxSize_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles frmELFSymbolsCheck_UseMaxSize.CheckedChanged
        ' With an empty grid there is no current row to compare against, so nothing is changed.
        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub
        ' The scrollbar is disabled first and re-enabled only through
        ' VerificaAbilitazioneArrayPortionScrollBar at the end, which keeps it off while max size
        ' is in use.
        ArrayPortionScrollbar.Enabled = False
        If globale.UseMaxSize <> frmELFSymbolsCheck_UseMaxSize.Checked Then
            globale.UseMaxSize = frmELFSymbolsCheck_UseMaxSize.Checked
            ' Marks a pending change only when the new setting differs from the UseMaxSize value
            ' stored in the current grid row; toggling back to the stored value clears it.
            _useMaxSizeChanged = (globale.UseMaxSize <> CBool(CurrentTableGrid.CurrentRow.Cells("UseMaxSize").Value))
            ' Using the maximum size forces the portion to its largest value, so the size below
            ' becomes the full array.
            If globale.UseMaxSize Then ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
        End If
        ' Size is element size times portion, e.g. ELFVarSize 4 and scrollbar value 10 give "40";
        ' Trim removes the leading space Str puts before positive numbers. Assigning only on a
        ' real difference avoids firing SizeLab_TextChanged when nothing changed.
        If SizeLab.Text <> Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value)) Then SizeLab.Text = Trim(Str(globale.ELFVarSize * ArrayPortionScrollbar.Value)) 'forza snap count in fase di start
        SistemaAspettoArrayPortionScrollBarESize()
        VerificaAbilitazioneArrayPortionScrollBar()
        VerificaAbilitazioneComandoAggiorna()
    End Sub
    Private Sub VerificaVisibilitàArrayPortionScrollBar(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        VerificaAbilitazioneArrayPortionScrollBar()
    End Sub

    Private Sub SizeLab_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles SizeLab.TextChanged
        Try
            If Not MyObjectsNavigator.BindingSource Is Nothing Then
                If Not MyObjectsNavigator.BindingSource.Current Is Nothing Then
                    Dim r As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
                    ' A pending size change means the label's byte count differs from the row's
                    ' NByte column; e.g. label "40" against NByte 32 sets the flag.
                    _sizeChanged = (CInt(SizeLab.Text) <> CInt(r("NByte")))
                    VerificaAbilitazioneComandoAggiorna()
                    AggiornaLFW()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    Public Sub VerificavisibilityLayoutSize()
        ' Depends on the tab key set in the search-mode handlers, so the layout size shows only
        ' while the structured tab is selected.
        LayoutSize.Visible = ListsTabControl.SelectedTab.Name = "Strutturata"
    End Sub
    Public Sub VerificavisibilityUseMaxSize()
        ' Without a UseMaxSize column the check box is always hidden; with it, it shows only for
        ' an array in the structured tab.
        If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
            ' VB's And evaluates both sides, so SelectedTab is read even when the variable is not
            ' an array.
            frmELFSymbolsCheck_UseMaxSize.Visible = globale.IsArray And ListsTabControl.SelectedTab.Name = "Strutturata"
        Else
            frmELFSymbolsCheck_UseMaxSize.Visible = False
        End If
    End Sub
    Public Sub VerificaVisibilityArrayPortionScrollBar()
        ArrayPortionScrollbar.Visible = globale.IsArray And ListsTabControl.SelectedTab.Name = "Strutturata"
    End Sub
    Public Sub VerificaAbilitazioneArrayPortionScrollBar()
        ' The portion is adjustable only for arrays whose size is not pinned to the maximum.
        ArrayPortionScrollbar.Enabled = globale.IsArray And Not globale.UseMaxSize
    End Sub
    Public Sub VerificaAbilitazioneComandoAggiorna()
    End Sub
    Public Sub ConfermaMaxresult()
        ' Re-runs the search with the current name text, as enabling real-time search does.
        Dim s As String = NewName.Text
        AggiornaListaVariabili(s, False)
    End Sub
#End Region

#Region "Comodo elementi presenza in ricerca"

    Public Sub NameSearchGroupVisibility()
        ' The name search group is shown only when the grid has rows and one of them is current.
        NameSearchGroupBox.Visible = (CurrentTableGrid.Rows.Count > 0) And (CurrentTableGrid.CurrentRow IsNot Nothing)
    End Sub

    Private Sub AddNewItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorAddNewItem.Click
        ' Adding or deleting a record can change the row count or the current row, so visibility
        ' is re-evaluated after each.
        NameSearchGroupVisibility()
    End Sub

    Private Sub DeleteItem_Click(sender As Object, e As EventArgs) Handles BindingNavigatorDeleteItem.Click
        NameSearchGroupVisibility()
    End Sub

#End Region

#Region " code view "
    Private Sub close_button_system_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Closes the form only while the application itself is shutting down; any error raised by
        ' Close is ignored.
        If Not ClosingApplication Then Exit Sub
        Try
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "Type"
    Public Sub AggiornaTipoInLista()
        ' Assumes the navigator's binding source has a current row; the two column values read
        ' here drive the combo refill.
        Dim r As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        Dim nbytesinglevalue As Integer = CInt(r("NByteSingleValue"))
        Dim type As Integer = CInt(r("Type"))
        AggiornaTipoInListaCode(nbytesinglevalue, type)
    End Sub
    Public Sub AggiornaTipoInListaCode(ByVal nbytesinglevalue As Integer, ByVal type As Integer)
        ' TYPES_LIST.Enabled doubles as a re-entrancy guard: refilling and selecting in the combo
        ' can fire events that call back here, and such nested calls see it disabled and do
        ' nothing.
        If TYPES_LIST.Enabled Then
            TYPES_LIST.Enabled = False
            BreakPoint1_Count.Enabled = False
            BreakPoint2_Count.Enabled = False
            Try
            ' Channels have no type selection, so the combo and the dimensions layout are hidden
            ' and no refill happens.
            If CurrentTable.TableName = "Channels" Then
                TYPES_LIST.Visible = False
                Dimensionslayout.Visible = False
            Else
                TYPES_LIST.Visible = True
                Select Case CurrentTable.TableName
                    Case "CalibrationValues"
                        FillCombo(CalibrationIdTable, TYPES_LIST)
                        Dimensionslayout.Visible = False
                    Case Else
                        ' The single-value byte width picks the allowed type IDs: 1 byte and 2
                        ' bytes each get their own set, and any other width gets the union of both
                        ' sets for that table.
                        Select Case nbytesinglevalue
                            Case 1
                                ' A table name not listed here leaves the combo's previous content
                                ' in place, yet the element and LFW updates below still run.
                                Select Case CurrentTable.TableName
                                    Case "CalibrationSharedAxes"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='60')", DatasetFSC)
                                        FillCombo(DatasetFSC, TYPES_LIST)
                                    Case "CalibrationCurves"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='07' OR ID='62' OR ID='67' OR ID='72')", PD1_DS)
                                        FillCombo(PD1_DS, TYPES_LIST)
                                    Case "CalibrationMaps"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='08' OR ID='63' OR ID='68' OR ID='73' OR ID='73')", DatasetFSC_MAP)
                                        FillCombo(DatasetFSC_MAP, TYPES_LIST)
                                    Case "CalibrationCuboids"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='03')", DatasetFSC_CUB)
                                        FillCombo(DatasetFSC_CUB, TYPES_LIST)
                                End Select
                            Case 2
                                Select Case CurrentTable.TableName
                                    Case "CalibrationSharedAxes"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='61')", DatasetFSC)
                                        FillCombo(DatasetFSC, TYPES_LIST)
                                    Case "CalibrationCurves"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='04' OR ID='64' OR ID='74')", PD1_DS)
                                        FillCombo(PD1_DS, TYPES_LIST)
                                    Case "CalibrationMaps"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='05' OR ID='65' OR ID='75')", DatasetFSC_MAP)
                                        FillCombo(DatasetFSC_MAP, TYPES_LIST)
                                    Case "CalibrationCuboids"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='05')", DatasetFSC_CUB)
                                        FillCombo(DatasetFSC_CUB, TYPES_LIST)
                                End Select
                            Case Else
                                Select Case CurrentTable.TableName
                                    Case "CalibrationSharedAxes"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='60' OR ID='61')", DatasetFSC)
                                        FillCombo(DatasetFSC, TYPES_LIST)
                                    Case "CalibrationCurves"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='62' OR ID='64' OR ID='67' OR ID='72' OR ID='74')", PD1_DS)
                                        FillCombo(PD1_DS, TYPES_LIST)
                                    Case "CalibrationMaps"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='63' OR ID='65' OR ID='68' OR ID='73' OR ID='75')", DatasetFSC_MAP)
                                        FillCombo(DatasetFSC_MAP, TYPES_LIST)
                                    Case "CalibrationCuboids"
                                        FilterTable("(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", DatasetFSC_CUB)
                                        FillCombo(DatasetFSC_CUB, TYPES_LIST)
                                End Select
                        End Select
                        ' Runs for every table except CalibrationValues, after the combo has been
                        ' refilled.
                        AggiornaElementoConTipo()
                        AggiornaLFW()
                End Select
                Try
                    Dim dataViewTag As DataView = CType(TYPES_LIST.DataSource, DataView)
                    Dim table As DataTable = dataViewTag.ToTable
                    ' IDs are stored as two-digit text, so the numeric type is padded before
                    ' matching, e.g. type 2 becomes '02' while 72 stays '72'.
                    Dim row() As DataRow = table.Select("ID = '" & type.ToString.Trim.PadLeft(2, "0"c) & "'")
                    ' An exact single match is selected; no match or several matches fall back to
                    ' the first row of the filtered list.
                    If row.Length = 1 Then
                        TYPES_LIST.SelectedValue = row(0)("ID")
                    Else
                        TYPES_LIST.SelectedValue = table.Rows(0)("ID")
                    End If
                Catch ex As Exception
                End Try
            End If
            Finally
            ' The guard is released here together with the breakpoint counters, which were
            ' disabled for the same span, also when the refill throws.
            BreakPoint1_Count.Enabled = True
            BreakPoint2_Count.Enabled = True
            TYPES_LIST.Enabled = True
            End Try
        End If
    End Sub
    Private Sub AggiornaTipoConElemento()
        ' The selected combo value is two-digit text such as "02"; CInt turns it into 2, the form
        ' the Select Case below compares.
        Dim r As DataRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        Dim nByte As Integer = CInt(r("NByteSingleValue"))
        Dim newTypename As Integer = CInt(TYPES_LIST.SelectedValue)
        Select Case CurrentTable.TableName
            Case "CalibrationSharedAxes"
                ' Setting a column width to 0 hides that column of the dimensions layout; shared
                ' axes keep only column 0 and use just the first breakpoint counter.
                Dimensionslayout.ColumnStyles(1).Width = 0
                Dimensionslayout.ColumnStyles(2).Width = 0
                Dimensionslayout.ColumnStyles(3).Width = 0
                Dimensionslayout.ColumnStyles(4).Width = 0
                Dimensionslayout.ColumnStyles(5).Width = 0
                Dimensionslayout.ColumnStyles(6).Width = 0
                Dimensionslayout.ColumnStyles(7).Width = 0
                Dimensionslayout.ColumnStyles(8).Width = 0
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = True
                TypeLayout.ColumnStyles(2).Width = 0
            Case "CalibrationCurves"
                Dimensionslayout.ColumnStyles(1).Width = 0
                Dimensionslayout.ColumnStyles(2).Width = 0
                Dimensionslayout.ColumnStyles(5).Width = 0
                Dimensionslayout.ColumnStyles(6).Width = 0
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = False
                ' Types 72 and 74 show the dimensions and hide TypeLayout column 2, types 62, 64
                ' and 67 hide the dimensions, and any other type shows them.
                Select Case newTypename
                    Case 72, 74
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case 62, 64, 67
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        ' TypeLayout column 2 gets width 30 only for single-byte values; e.g.
                        ' nByte 2 keeps it at 0.
                        If nByte > 1 Then
                            TypeLayout.ColumnStyles(2).Width = 0
                        Else
                            TypeLayout.ColumnStyles(2).Width = 30
                        End If
                End Select
            Case "CalibrationMaps", "CalibrationCuboids"
                ' Maps and cuboids restore the widths that curves and shared axes zero, because
                ' they need both breakpoint counters.
                Dimensionslayout.ColumnStyles(1).Width = 20
                Dimensionslayout.ColumnStyles(2).Width = 26
                Dimensionslayout.ColumnStyles(5).Width = 20
                Dimensionslayout.ColumnStyles(6).Width = 16
                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = True
                ' Same split as for curves, with the map codes: 73 and 75 show the dimensions, 63,
                ' 65 and 68 hide them.
                Select Case newTypename
                    Case 73, 75
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case 63, 65, 68
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        If nByte > 1 Then
                            TypeLayout.ColumnStyles(2).Width = 0
                        Else
                            TypeLayout.ColumnStyles(2).Width = 30
                        End If
                End Select
            Case "CalibrationValues"
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = False
                TypeLayout.ColumnStyles(2).Width = 0
            Case Else
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = False
                ' Only this branch hides TypeLayout as a whole; the other branches leave its
                ' visibility unchanged, so it is not shown again here.
                TypeLayout.Visible = False
        End Select
    End Sub
#End Region

End Class
End Namespace
