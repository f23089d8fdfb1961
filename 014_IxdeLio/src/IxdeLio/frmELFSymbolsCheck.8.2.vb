' Partial form logic for a symbol browser: it switches the search mode, keeps a byte size label in
' step with a scrollbar and a maximum-size checkbox, and shows the type and breakpoint editors for
' the row currently selected in MyObjectsNavigator.BindingSource. The two search-mode handlers
' rebuild the tab pages while _isLoading is set, and several visibility checks later compare
' SelectedTab.Name with the page keys given there. The size label's TextChanged handler compares
' the label with the row's stored NByte and sets _isSizeChanged. The shared ArraySettings flags
' decide whether the scrollbar and the checkbox are enabled. AggiornaTipoInListaCode fills the
' type combo for the current table and byte width, loads the breakpoint counts, then selects the
' row's type, with the combo's Enabled flag guarding against re-entry.
Namespace IxdeLio
Partial Public Class frmELFSymbolsCheck
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When checked, the true string is stored as the RealTimeSearch setting and the list is
    ''' refreshed at once with the text already in NewName, so results match it before the next
    ''' keystroke. When unchecked, the false string is stored, UpdateList is cleared and no refresh
    ''' is made.
    ''' </summary>
    Private Sub RealTimeSearch_CheckedChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles RealTimeSearch.CheckedChanged

        Dim s As String

        If RealTimeSearch.Checked Then
            ResourceLocalizer.AppContext.Settings.SetGeneralSetting("RealTimeSearch", New CalneZa.JalroTec(Boolean.TrueString))
            EditorSession.ProjectContext.UpdateList = True
            s = NewName.Text
            Me.AggiornaListaVariabili(s, False)
        Else
            ResourceLocalizer.AppContext.Settings.SetGeneralSetting("RealTimeSearch", New CalneZa.JalroTec(Boolean.FalseString))
            EditorSession.ProjectContext.UpdateList = False
        End If
    End Sub

    ''' <summary>
    ''' CheckedChanged fires both when the radio button turns off and when it turns on, so only the
    ''' turn-on case does work. Regex mode keeps just the flat list on a single "Completa" page.
    ''' </summary>
    Private Sub AzioneSearchRexEx(ByVal e As Object, ByVal m As System.EventArgs) Handles SearchModeRegExp.CheckedChanged

        If SearchModeRegExp.Checked Then
            _isLoading = True  'Disabilita gestione eventi
            ' Index 1 must exist here, which holds when the previous mode built two pages.
            ' Emptying the pages first detaches the list controls, so they can be re-added to the
            ' new pages.
            ListsTabControl.TabPages(1).Controls.Clear()
            ListsTabControl.TabPages(0).Controls.Clear()
            ListsTabControl.TabPages.Clear()
            ' The first argument becomes the page Name. VerificavisibilityLayoutSize and the other
            ' checks compare it with "Strutturata", so in this mode the layout-size controls stay
            ' hidden.
            ListsTabControl.TabPages.Add("Completa", ResourceLocalizer.AppContext.GetString("frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(FlatVariablesList)
            FlatVariablesList.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)
            _isLoading = False 'Abilita gestione eventi 
            GetToolTip().SetToolTip(NewName, ResourceLocalizer.AppContext.GetString("ToolTip", "REGULAREXPRESSION", Nothing))
        End If

    End Sub

    ''' <summary>
    ''' Prefix mode builds two pages: the structured list at index 0 and the flat list at index 1.
    ''' </summary>
    Private Sub AzioneSearchPrefix(ByVal e As Object, ByVal m As System.EventArgs) Handles SearchModePrefix.CheckedChanged

        If SearchModePrefix.Checked Then
            _isLoading = True
            ' Only page 0 is emptied because regex mode leaves a single page.
            ListsTabControl.TabPages(0).Controls.Clear()
            ListsTabControl.TabPages.Clear()
            ListsTabControl.TabPages.Add("Strutturata", ResourceLocalizer.AppContext.GetString("frmELFSymbolsCheck", "TAB0", Nothing))
            ListsTabControl.TabPages.Add("Completa", ResourceLocalizer.AppContext.GetString("frmELFSymbolsCheck", "TAB1", Nothing))
            ListsTabControl.TabPages(0).Controls.Add(PrimaryElfVariables)
            PrimaryElfVariables.Dock = DockStyle.Fill
            ListsTabControl.TabPages(1).Controls.Add(FlatVariablesList)
            FlatVariablesList.Dock = DockStyle.Fill
            AggiornaUIDaDatabase(True)
            _isLoading = False
            GetToolTip().SetToolTip(NewName, ResourceLocalizer.AppContext.GetString("ToolTip", "PREFIX", Nothing))
        End If

    End Sub

    ''' <summary>
    ''' Returns on an empty grid because CurrentRow is read below.
    ''' </summary>
    Private Sub OnCurrentRowChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles frmELFSymbolsCheck_UseMaxSize.CheckedChanged

        If CurrentTableGrid.Rows.Count = 0 Then Exit Sub

        ' The scrollbar is disabled first. VerificaAbilitazioneArrayPortionScrollBar at the end
        ' enables it again only when custom size is allowed and maximum size is off.
        ArrayPortionScrollbar.Enabled = False

        'Gestione maximum Size
        If SessionHelpers.ArraySettings.IsOnCustomSingleValueSize <> frmELFSymbolsCheck_UseMaxSize.Checked Then
            SessionHelpers.ArraySettings.IsOnCustomSingleValueSize = frmELFSymbolsCheck_UseMaxSize.Checked
            ' _isSearchEnabled becomes True when the new checkbox state differs from the
            ' UseMaxSize value stored in the current grid row.
            _isSearchEnabled = (SessionHelpers.ArraySettings.IsOnCustomSingleValueSize <> CBool(CurrentTableGrid.CurrentRow.Cells("UseMaxSize").Value))
            ' Turning maximum size on pushes the scrollbar to its maximum, so the size shown below
            ' is the largest one.
            If SessionHelpers.ArraySettings.IsOnCustomSingleValueSize Then ArrayPortionScrollbar.Value = ArrayPortionScrollbar.Maximum
        End If

        ' Size is the byte width times the scrollbar value; for example, 4 bytes times 10 gives
        ' "40". Str puts a leading space before positive numbers, and Trim removes it. The text is
        ' assigned only when it differs, so SizeLab.TextChanged fires only on a real change.
        If SizeLab.Text <> Trim(Str(SessionHelpers.ArraySettings.nbytesinglevalue * ArrayPortionScrollbar.Value)) Then SizeLab.Text = Trim(Str(SessionHelpers.ArraySettings.nbytesinglevalue * ArrayPortionScrollbar.Value))

        SistemaAspettoArrayPortionScrollBarESize()
        VerificaAbilitazioneArrayPortionScrollBar()
        VerificaAbilitazioneComandoAggiorna()

    End Sub

    ''' <summary>
    ''' This handler has no Handles clause and only re-applies the scrollbar enable rule.
    ''' </summary>
    Private Sub OnArrayPortionScrollbarChanged(ByVal e As Object, ByVal m As System.EventArgs)

        VerificaAbilitazioneArrayPortionScrollBar()

    End Sub

    ''' <summary>
    ''' Marks the size as changed when SizeLab differs from the current row's NByte; for example,
    ''' "40" against 32 gives True. If the text is not numeric, CInt throws and the exception is
    ''' swallowed, so _isSizeChanged keeps its old value and the vocabulary is not refreshed.
    ''' </summary>
    Private Sub AzioneSecureTextBoxSizeSchanged(ByVal e As Object, ByVal m As System.EventArgs) Handles SizeLab.TextChanged

        Dim sa As DataRow

        Try
            ' With no binding source or no current row there is nothing to compare, and the flag
            ' is left as it is.
            If MyObjectsNavigator.BindingSource Is Nothing Then Exit Sub
            If MyObjectsNavigator.BindingSource.Current Is Nothing Then Exit Sub

            sa = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
            _isSizeChanged = (CInt(SizeLab.Text) <> CInt(sa("NByte")))

            VerificaAbilitazioneComandoAggiorna()

            AggiornaVocabolario()

        Catch ex As Exception

        End Try

    End Sub

    Public Sub VerificavisibilityLayoutSize()
        ' True only on the structured page, and that page exists only in prefix mode.
        LayoutSize.Visible = (ListsTabControl.SelectedTab.Name = "Strutturata")
    End Sub

    Public Sub VerificavisibilityUseMaxSize()
        ' The checkbox is shown only when the grid has a UseMaxSize column, custom size is allowed
        ' and the structured page is selected.
        If CurrentTableGrid.Columns.Contains("UseMaxSize") Then
            frmELFSymbolsCheck_UseMaxSize.Visible = (SessionHelpers.ArraySettings.bAllowToCustomSingleValueSize) And (ListsTabControl.SelectedTab.Name = "Strutturata")
        Else
            frmELFSymbolsCheck_UseMaxSize.Visible = False
        End If
    End Sub

    Public Sub VerificaVisibilityArrayPortionScrollBar()
        ArrayPortionScrollbar.Visible = (SessionHelpers.ArraySettings.bAllowToCustomSingleValueSize) And (ListsTabControl.SelectedTab.Name = "Strutturata")
    End Sub

    Public Sub VerificaAbilitazioneArrayPortionScrollBar()
        ' Enabled only when custom size is allowed and maximum size is off. While maximum size is
        ' on, the value stays where OnCurrentRowChanged pushed it.
        ArrayPortionScrollbar.Enabled = (SessionHelpers.ArraySettings.bAllowToCustomSingleValueSize) And Not SessionHelpers.ArraySettings.IsOnCustomSingleValueSize
    End Sub

    Public Sub VerificaAbilitazioneComandoAggiorna()

    End Sub

    ''' <summary>
    ''' Re-runs the list update with the current search text, as the real-time path does.
    ''' </summary>
    Public Sub ConfermaMaxresult()
        Dim sa As String
        sa = NewName.Text
        Me.AggiornaListaVariabili(sa, False)
    End Sub

    Public Sub NameSearchGroupVisibility()
        ' The search group needs both at least one row and a current row, because the size logic
        ' reads CurrentRow.
        NameSearchGroupBox.Visible = ((CurrentTableGrid.Rows.Count > 0) And (Not CurrentTableGrid.CurrentRow Is Nothing))
    End Sub

    ''' <summary>
    ''' Despite its name, this runs on the navigator's add-new click and only recomputes the search
    ''' group's visibility.
    ''' </summary>
    Private Sub CurrentTableGrid_RowsChanged(ByVal e As Object, ByVal m As System.EventArgs) Handles BindingNavigatorAddNewItem.Click
        NameSearchGroupVisibility()
    End Sub

    Private Sub AzioneBindingNavigatorDeleteItem(ByVal e As Object, ByVal m As System.EventArgs) Handles BindingNavigatorDeleteItem.Click
        NameSearchGroupVisibility()
    End Sub

    Private Sub OnClosePermitted(ByVal e As Object, ByVal m As System.EventArgs)

        ' The form closes only when the close policy allows it, and any exception from Close is
        ' swallowed. This handler has no Handles clause in this part of the class.
        If AppLifecycle.ClosePolicy.CloseForm Then
            Try
                Me.Close()
            Catch s As Exception

            End Try
        End If
    End Sub


    ''' <summary>
    ''' Reads the byte width and the stored type from the current row and passes them on. Current
    ''' must be a DataRowView, because there is no null check here as there is in the size handler.
    ''' </summary>
    Sub AggiornaTipoInLista()

        Dim SelectedRow As DataRow
        Dim nbytesinglevalue As Integer
        Dim type As Integer

        'Extract the Datarow from the Drid
        SelectedRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        nbytesinglevalue = CInt(SelectedRow("NByteSingleValue"))
        type = CInt(SelectedRow("Type"))
        AggiornaTipoInListaCode(nbytesinglevalue, type)
    End Sub
    Sub AggiornaTipoInListaCode(ByVal nbytesinglevalue As Integer, ByVal type As Integer)

        ' TYPES_LIST.Enabled acts as a re-entry guard. Combo or breakpoint events raised while the
        ' lists are refilled call back in, find the combo disabled, and return before the Try. An
        ' early return therefore skips the Finally and leaves the controls as they were.
        If Not TYPES_LIST.Enabled Then Exit Sub

        TYPES_LIST.Enabled = False
        BreakPoint1_Count.Enabled = False   'questi al cambia tipo non hanno modo di cambiare quindi li abilito false temporaneamente per evitare side-effects
        BreakPoint2_Count.Enabled = False   'questi al cambia tipo non hanno modo di cambiare quindi li abilito false temporaneamente per evitare side-effects
        Try


        ' The Channels table has no type choice, so the combo and dimensions layout are hidden and
        ' no type is selected.
        If (EditorSession.ProjectContext.CurrentTable.TableName = "Channels") Then

            TYPES_LIST.Visible = False
            Dimensionslayout.Visible = False
        Else
            TYPES_LIST.Visible = True

            ' CalibrationValues takes the whole dt_list without filtering by width, and it loads
            ' no breakpoints.
            If EditorSession.ProjectContext.CurrentTable.TableName = "CalibrationValues" Then

                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.dt_list, TYPES_LIST)

                Dimensionslayout.Visible = False

            Else
                'Seleziona la tabella dei tipi
                Select Case nbytesinglevalue
                    ' The allowed type IDs depend on the width. One-byte and two-byte values get
                    ' separate sets, and any other width gets their union. For CalibrationCurves,
                    ' width 1 gives 02, 07, 62, 67 and 72; width 2 gives 04, 64 and 74; width 4
                    ' gives all eight. A table not named in these cases leaves the combo filled as
                    ' before.
                    Case 1
                        Select Case EditorSession.ProjectContext.CurrentTable.TableName
                            Case "CalibrationSharedAxes"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='60')", ResourceLocalizer.AppContext.qdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qdd, TYPES_LIST)
                            Case "CalibrationCurves"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='02' OR ID='07' OR ID='62' OR ID='67' OR ID='72')", ResourceLocalizer.AppContext.qtdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qtdd, TYPES_LIST)
                            Case "CalibrationMaps"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='03' OR ID='08' OR ID='63' OR ID='68' OR ID='73' OR ID='73')", ResourceLocalizer.AppContext.qouadd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qouadd, TYPES_LIST)
                            Case "CalibrationCuboids"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='03')", ResourceLocalizer.AppContext.dcb)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.dcb, TYPES_LIST)

                        End Select
                    Case 2
                        Select Case EditorSession.ProjectContext.CurrentTable.TableName
                            Case "CalibrationSharedAxes"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='61')", ResourceLocalizer.AppContext.qdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qdd, TYPES_LIST)
                            Case "CalibrationCurves"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='04' OR ID='64' OR ID='74')", ResourceLocalizer.AppContext.qtdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qtdd, TYPES_LIST)
                            Case "CalibrationMaps"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='05' OR ID='65' OR ID='75')", ResourceLocalizer.AppContext.qouadd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qouadd, TYPES_LIST)
                            Case "CalibrationCuboids"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='05')", ResourceLocalizer.AppContext.dcb)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.dcb, TYPES_LIST)
                        End Select
                    Case Else

                        Select Case EditorSession.ProjectContext.CurrentTable.TableName
                            Case "CalibrationSharedAxes"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='60' OR ID='61')", ResourceLocalizer.AppContext.qdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qdd, TYPES_LIST)
                            Case "CalibrationCurves"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='02' OR ID='04' OR ID='07' OR ID='62' OR ID='64' OR ID='67' OR ID='72' OR ID='74')", ResourceLocalizer.AppContext.qtdd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qtdd, TYPES_LIST)
                            Case "CalibrationMaps"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='03' OR ID='05' OR ID='08' OR ID='63' OR ID='65' OR ID='68' OR ID='73' OR ID='75')", ResourceLocalizer.AppContext.qouadd)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.qouadd, TYPES_LIST)
                            Case "CalibrationCuboids"
                                ResourceLocalizer.AppContext.RunQuery("(Type='CalibrationObjectType') AND (ID='03' OR ID='05')", ResourceLocalizer.AppContext.dcb)
                                SessionHelpers.ArraySettings.RiempiComboChiave(ResourceLocalizer.AppContext.dcb, TYPES_LIST)
                        End Select
                End Select
                ' Breakpoints and vocabulary are refreshed only on this path, that is, for tables
                ' other than Channels and CalibrationValues.
                LoadBreakPointValues()
                AggiornaVocabolario()
            End If
            Try
                'Seleziona il tipo corrente
                Dim dv As DataView = CType(TYPES_LIST.DataSource, DataView)
                Dim dt As DataTable = dv.ToTable
                ' The numeric type is zero-padded to two characters to match the string IDs; for
                ' example, 5 becomes "05" and 72 stays "72".
                Dim list As DataRow() = dt.Select("ID = '" & type.ToString.Trim().PadLeft(2, "0"c) & "'")
                If list.Length = 1 Then
                    TYPES_LIST.SelectedValue = list(0).Item("ID")
                Else
                    ' If the type is not exactly one of the allowed IDs, the first allowed type is
                    ' selected. An empty list throws here, and the empty Catch leaves the
                    ' selection unchanged.
                    TYPES_LIST.SelectedValue = dt.Rows(0).Item("ID")
                End If
            Catch ex As Exception
            End Try
        End If

        Finally
        ' Runs even when an exception escapes the body, which has no Catch of its own, so the
        ' controls are never left disabled by a failure.
        BreakPoint1_Count.Enabled = True    'riabilito i controlli
        BreakPoint2_Count.Enabled = True    'riabilito i controlli
        TYPES_LIST.Enabled = True
        End Try

    End Sub

    Private Sub UpdateDimensionsLayout()

        'Prepara il formato del layout secondo il tipo selezionato
        Dim SelectedRow As DataRow
        Dim nbytesinglevalue As Integer
        Dim type As Integer

        'Recupera la riga estratta dal Datarid
        SelectedRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        nbytesinglevalue = CInt(SelectedRow("NByteSingleValue"))
        ' The width comes from the stored row, but the type comes from the combo, so the layout
        ' follows what the user has picked rather than what is saved.
        type = CInt(TYPES_LIST.SelectedValue)

        Select Case EditorSession.ProjectContext.CurrentTable.TableName
            Case "CalibrationSharedAxes"
                ' Shared axes have a single dimension, so columns 1 to 8 are collapsed and only
                ' the first breakpoint count is editable. Columns 3, 4, 7 and 8 are set only in
                ' this branch, so later branches keep whatever width they were left with.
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
                TypeLayout.ColumnStyles(3).Width = 0

            Case "CalibrationCurves"
                Dimensionslayout.ColumnStyles(1).Width = 0
                Dimensionslayout.ColumnStyles(2).Width = 0
                Dimensionslayout.ColumnStyles(5).Width = 0
                Dimensionslayout.ColumnStyles(6).Width = 0

                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = False
                ' Types 72 and 74 show the layout without the extra type columns, and 62, 64 and
                ' 67 hide it. Any other type widens TypeLayout columns 2 and 3 to 90 and 40, but
                ' only for one-byte values; for example, type 2 at width 1 gets them, while the
                ' same type at width 2 gets 0.
                Select Case type
                    Case 72, 74
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                        TypeLayout.ColumnStyles(3).Width = 0
                    Case 62, 64, 67
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                        TypeLayout.ColumnStyles(3).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        If nbytesinglevalue > 1 Then
                            TypeLayout.ColumnStyles(2).Width = 0
                            TypeLayout.ColumnStyles(3).Width = 0
                        Else
                            TypeLayout.ColumnStyles(2).Width = 90
                            TypeLayout.ColumnStyles(3).Width = 40
                        End If
                End Select

            Case "CalibrationMaps", "CalibrationCuboids"
                ' These widths must be restored here, because the curves and shared-axes branches
                ' set them to zero and the widths persist between calls.
                Dimensionslayout.ColumnStyles(1).Width = 20
                Dimensionslayout.ColumnStyles(2).Width = 26
                Dimensionslayout.ColumnStyles(5).Width = 20
                Dimensionslayout.ColumnStyles(6).Width = 16

                BreakPoint1_Count.Enabled = True
                BreakPoint2_Count.Enabled = True

                Select Case type
                    Case 73, 75
                        Dimensionslayout.Visible = True
                        TypeLayout.ColumnStyles(2).Width = 0
                        TypeLayout.ColumnStyles(3).Width = 0
                    Case 63, 65, 68
                        Dimensionslayout.Visible = False
                        TypeLayout.ColumnStyles(2).Width = 0
                        TypeLayout.ColumnStyles(3).Width = 0
                    Case Else
                        Dimensionslayout.Visible = True
                        If nbytesinglevalue > 1 Then
                            TypeLayout.ColumnStyles(2).Width = 0
                            TypeLayout.ColumnStyles(3).Width = 0
                        Else
                            TypeLayout.ColumnStyles(2).Width = 90
                            TypeLayout.ColumnStyles(3).Width = 40
                        End If
                End Select
            Case "CalibrationValues"
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = False
                TypeLayout.ColumnStyles(3).Width = 0
                TypeLayout.ColumnStyles(2).Width = 0
            ' Only this branch changes TypeLayout.Visible, so the other branches leave it as
            ' previously set.
            Case Else
                BreakPoint1_Count.Enabled = False
                BreakPoint2_Count.Enabled = False
                Dimensionslayout.Visible = False
                TypeLayout.Visible = False
        End Select
    End Sub

    ''' <summary>
    ''' Unlike UpdateDimensionsLayout, this reads the type stored in the row, not the combo
    ''' selection. A NumericUpDown throws when Value is outside its range. With no Catch here or in
    ''' the caller's Try, such an error propagates after that Finally runs.
    ''' </summary>
    Private Sub LoadBreakPointValues()

        Dim SelectedRow As DataRow
        Dim nbytesinglevalue As Integer
        Dim type As Integer

        'Recupera la riga estratta dal Datarid
        SelectedRow = CType(MyObjectsNavigator.BindingSource.Current, DataRowView).Row
        nbytesinglevalue = CInt(SelectedRow("NByteSingleValue"))
        type = CInt(SelectedRow("Type"))
        'Seleziona la struttura datagrid dei breakpoint
        Select Case EditorSession.ProjectContext.CurrentTable.TableName
            Case "CalibrationSharedAxes"
                BreakPoint1_Count.Value = CInt(SelectedRow.Item("BreakPoint1_Count"))
                BreakPoint1_CountPlusValue.Text = "0"
                BreakPoint2_Count.Value = 0
                BreakPoint2_CountPlusValue.Text = "0"
            Case "CalibrationCurves"
                BreakPoint1_Count.Value = CInt(SelectedRow.Item("BreakPoint1_Count"))
                Select Case CInt(SelectedRow.Item("Type"))
                    ' For these curve types the companion count shows "0". For the others it
                    ' repeats the stored count; for example, a count of 8 shows "8".
                    Case 62, 64, 67, 72, 74
                        BreakPoint1_CountPlusValue.Text = "0"
                    Case Else
                        BreakPoint1_CountPlusValue.Text = CInt(SelectedRow.Item("BreakPoint1_Count")).ToString
                End Select
                BreakPoint2_Count.Value = 0
                BreakPoint2_CountPlusValue.Text = "0"
                EquiSpacedCheckBox.Checked = CBool(SelectedRow.Item("EquiSpaced"))
            Case "CalibrationMaps", "CalibrationCuboids"
                BreakPoint1_Count.Value = CInt(SelectedRow.Item("BreakPoint1_Count"))
                BreakPoint2_Count.Value = CInt(SelectedRow.Item("BreakPoint2_Count"))
                Select Case CInt(SelectedRow.Item("Type"))
                    Case 63, 65, 68, 73, 75
                        BreakPoint1_CountPlusValue.Text = "0"
                        BreakPoint2_CountPlusValue.Text = "0"
                    Case Else
                        BreakPoint1_CountPlusValue.Text = CInt(SelectedRow.Item("BreakPoint1_Count")).ToString
                        BreakPoint2_CountPlusValue.Text = CInt(SelectedRow.Item("BreakPoint2_Count")).ToString
                End Select
                EquiSpacedCheckBox.Checked = CBool(SelectedRow.Item("EquiSpaced"))
            ' Other tables leave all breakpoint controls untouched.
            Case Else
        End Select
    End Sub

End Class
End Namespace
