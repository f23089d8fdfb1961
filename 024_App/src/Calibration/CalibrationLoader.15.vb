' Loads the editing view for a calibration parameter when a node in a tree grid is entered.
' HandleCellEnter blocks re-entry with a per-form flag and reads a setting when the selected
' parameter changes. It then lays out the panels and picks a view loader from the parameter's
' tipo. When tipondim is 1 or 2 it also positions the grid cell and fills the increment editors
' through ApplyIncrementEditors and UpdateEditOptionsVisibility. State is shared through
' GridStates and CalibEditors, indexed by form, and CalibrationParams, indexed by form and
' parameter.
Imports DevComponents.AdvTree
Imports CalneZa
Imports CalneZa.FormAndControlModule
Imports AppContext.AppState

Namespace Calibration
    Partial Module CalibrationLoader

        ''' <summary>
        ''' Index_Form selects the entry in GridStates, CalibEditors and CalibrationParams; Cell
        ''' must carry a MemoryBlockReader.NodeTag in DataKey, or the casts below throw.
        ''' PreserveSelSet is only passed on to the view loaders.
        ''' </summary>
        Public Sub HandleCellEnter(ByVal Index_Form As Integer, ByVal Cell As DevComponents.AdvTree.Node, Optional ByVal PreserveSelSet As Boolean = False)
            Dim En_Tipo As Byte
            Dim Cni As Integer, Rni As Integer
            Dim Selezione As Integer

            Dim iSelectedProperty As Integer = -1

            ' Re-entry guard: while this form is still handling a previous cell enter, nested
            ' calls return at once instead of rebuilding the view halfway through.
            If GridStates(Index_Form).Dentro_Grid_EnterCell Then
                Exit Sub
            End If

            ' Only nodes whose NodeType is 0 open an editor; any other node is ignored and leaves
            ' the current view as it is.
            If CType(Cell.DataKey, DataReaders.MemoryBlockReader.NodeTag).NodeType <> 0 Then
                Exit Sub
            End If

            If iSelectedProperty = -1 Then
                iSelectedProperty = CType(Cell.DataKey, DataReaders.MemoryBlockReader.NodeTag).PropertyIndex
            End If

            ' The Editor_Dynamic_Edit_Point setting is consulted only when the parameter index
            ' changes. Moving between cells of the same parameter keeps the current
            ' EditPointEnabled value.
            If GridStates(Index_Form).indice_oggetto <> iSelectedProperty Then

                Dim editPointSetting As String = AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor_Dynamic_Edit_Point", "Enabled", False)
                ' Only "1" enables the edit point. For any value other than "1" or "0", "0" is
                ' passed to Salva_Settaggi under the same section and keys, so the next read finds
                ' "0".
                If editPointSetting = "1" Then
                    EditPointEnabled = True
                ElseIf editPointSetting = "0" Then
                    EditPointEnabled = False
                Else
                    EditPointEnabled = False
                    AppConstants.VectorDisplayHost.SharedData.Salva_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor_Dynamic_Edit_Point", "Enabled", "0", False, False)
                End If
                GridStates(Index_Form).indice_oggetto = iSelectedProperty
            End If

            Selezione = CalibrationParams(Index_Form, iSelectedProperty).tipo
            En_Tipo = CalibrationParams(Index_Form, iSelectedProperty).tipondim

            ' Raised before the layout and loader calls, so any cell enter they trigger is dropped
            ' by the guard above.
            GridStates(Index_Form).Dentro_Grid_EnterCell = True

            ' GPaneltop is held in twips and converted to pixels for the filter grid's Top.
            CalibEditors(Index_Form).Grid_Filter.Top = TwipsToPixelsY(CalibEditors(Index_Form), GridStates(Index_Form).GPaneltop)

            UpdateSplitterVisibility(Index_Form, iSelectedProperty)

            ' Row 0 of LayOutVettore is 0 high for an AsseCondiviso parameter, 25 high for an
            ' ArrayConAssiCondivisi parameter, and 0 high otherwise.
            If CalibrationParams(Index_Form, iSelectedProperty).AsseCondiviso = True Then
                SetBp3dLabelAndText(Index_Form, False, "", "")
                CalibEditors(Index_Form).LayOutVettore.RowStyles(0).Height = 0
                CalibEditors(Index_Form).LayOutVettore.Refresh()
            Else
                SetBp3dLabelAndText(Index_Form, False, "", "")
                If CalibrationParams(Index_Form, iSelectedProperty).ArrayConAssiCondivisi = True Then
                    CalibEditors(Index_Form).LayOutVettore.RowStyles(0).Height = 25
                Else
                    CalibEditors(Index_Form).LayOutVettore.RowStyles(0).Height = 0
                End If
                CalibEditors(Index_Form).LayOutVettore.Refresh()
            End If

            '  riduce a 0 il contenitore delle cconbo sopra ai vettori
            CalibEditors(Index_Form).Grid_layout.RowStyles(0).Height = 0
            CalibEditors(Index_Form).Grid_layout.ColumnStyles(0).Width = 0

            CalibEditors(Index_Form).SetToolbarItemVisibility(CalibEditors(Index_Form).ToolStripVettore.Items("BUTTON26"), False)

            ' Each single-code case below calls its view loader and then clears Grid_New's
            ' selection. A tipo with no case loads nothing, but the steps after the Select still
            ' run.
            Select Case Selezione
                Case 1, 6, 9, 12, 13, 14, 15, 16, 17, 18, 19, 20, 22, 23, 24, 25, 26, 27, 28, 29, 30

                    ' For this group, nothing is loaded when the form is in
                    ' ReferenceCalibrationType mode.
                    If Not GridStates(Index_Form).ReferenceCalibrationType Then

                        If IsVectorFlagSet(Index_Form) Then
                            SetArrayCalibrationView(Index_Form, False)
                            UpdateToolbarVisibility()
                        End If

                        DataGridRows(Index_Form, iSelectedProperty, Cell, "cvalue", False, "", False)

                        Dim Origine_rotary As New OggettoDescrittoreClass
                        ' Cni and Rni start at 0 and Origine_rotary is a new descriptor; the same
                        ' three are handed from LoadChecksumValues to ShowChecksumLabel.
                        LoadChecksumValues(Index_Form, Origine_rotary, Cni, Rni, False)
                        ShowChecksumLabel(Index_Form, Origine_rotary, Cni, Rni)

                    End If

                Case 7
                    ShowValueGrid(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 8
                    PrepareTableView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 2
                    LoadVectorView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 3
                    LoadTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 4
                    LoadMatrixView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 5
                    LoadCurveView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 60
                    InitializeVectorView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 61
                    InitializeArrayView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 67
                    LoadSharedAxesView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 68
                    LoadTwoAxisView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 62
                    ShowSharedAxesGrid(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 63
                    BuildTwoAxisTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 64
                    BuildSharedAxisTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 65
                    BuildRowTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 72
                    InitializeGridView(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 73
                    BuildSingleAxisTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 74
                    BuildMultiAxisTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
                Case 75
                    BuildBitTable(Index_Form, iSelectedProperty, PreserveSelSet)
                    CalibrationCleanup.DeviceHelper.ClearGridSelection(CalibEditors(Index_Form).Grid_New)
            End Select

            ' Only tipondim 1 or 2 positions the cursor and fills the increment editors; any other
            ' value skips straight to clearing the flag.
            Select Case En_Tipo
                Case 1, 2
                    ' Column and row come from the first visible Bp2 and Bp1 entries of this
                    ' parameter. The same pair is used again below to resolve the row, so the
                    ' cursor and the edit parameters refer to the same cell.
                    CalibEditors(Index_Form).Grid_Filter.SetCurrentCellCoordinates(iSelectedProperty, GetFirstBp2Visible(Index_Form, iSelectedProperty), GetFirstBp1Visible(Index_Form, iSelectedProperty))

                    ' Cleared before the follow-up calls, so a cell enter they trigger is
                    ' processed instead of dropped.
                    GridStates(Index_Form).Dentro_Grid_EnterCell = False
                    UpdateCorrectionValues(Index_Form)

                    UpdateToolbarVisibility()
                    ResetCorrectionFields(Index_Form)
                    Dim iRow = ResolveValueSlot(Index_Form, iSelectedProperty, GetFirstBp2Visible(Index_Form, iSelectedProperty), GetFirstBp1Visible(Index_Form, iSelectedProperty))

                    ' The selected row's ParaDes1..4, MinEdit, MaxEdit and Format feed this call.
                    ' ApplyIncrementEditors runs after it, so the editors show the increment
                    ' fields as they stand once it has run.
                    CalibrationParams(Index_Form, iSelectedProperty).CalcolaParametriBasePerModifiche(CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).ParaDes1, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).ParaDes2, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).ParaDes3, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).ParaDes4, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).MinEdit, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).MaxEdit, CalibrationParams(Index_Form, iSelectedProperty).riga(iRow).Format)

                    ApplyIncrementEditors(Index_Form, iSelectedProperty)

                    UpdateEditOptionsVisibility(Index_Form)
            End Select

            ' Cleared on every normal exit, including the early-free paths through the Select, so
            ' the next cell enter is not blocked.
            GridStates(Index_Form).Dentro_Grid_EnterCell = False
        End Sub
        ''' <summary>
        ''' Copies one parameter's increment settings into the absolute and percent spin editors of
        ''' form indice.
        ''' </summary>
        Public Sub ApplyIncrementEditors(ByVal indice As Integer, ByVal indice_ogg As Integer)

            ' The two check boxes are always set to opposite states, both taken from
            ' PercentChange.
            CalibEditors(indice).AbsCheckBox.Checked = Not CalibrationParams(indice, indice_ogg).PercentChange
            CalibEditors(indice).PercCheckBox.Checked = CalibrationParams(indice, indice_ogg).PercentChange

            CalibEditors(indice).AbsIncDI.Value = CalibrationParams(indice, indice_ogg).IncrementoIngBase
            ' The minimum increment is both the step and the lower bound, so the editor cannot go
            ' below one step. For example, with IncrementoIngMinimo 0.01 the value moves 0.01 at a
            ' time and stops at 0.01.
            CalibEditors(indice).AbsIncDI.Increment = CalibrationParams(indice, indice_ogg).IncrementoIngMinimo
            CalibEditors(indice).AbsIncDI.MinValue = CalibrationParams(indice, indice_ogg).IncrementoIngMinimo
            ' "0.####" shows up to four decimals and drops trailing zeros: 2 displays as "2" and
            ' 0.125 as "0.125".
            CalibEditors(indice).AbsIncDI.DisplayFormat = "0.####"


            CalibEditors(indice).AbsShiftIncDI.Value = CalibrationParams(indice, indice_ogg).IncrementoIngShift
            CalibEditors(indice).AbsShiftIncDI.Increment = CalibrationParams(indice, indice_ogg).IncrementoIngMinimo
            CalibEditors(indice).AbsShiftIncDI.MinValue = CalibrationParams(indice, indice_ogg).IncrementoIngMinimo
            CalibEditors(indice).AbsShiftIncDI.DisplayFormat = "0.####"


            CalibEditors(indice).PercDI.Value = CalibrationParams(indice, indice_ogg).IncrementoPercBase
            CalibEditors(indice).PercDI.Increment = CalibrationParams(indice, indice_ogg).IncrementoPercMinimo
            CalibEditors(indice).PercDI.MinValue = CalibrationParams(indice, indice_ogg).IncrementoPercMinimo
            ' Percent increments are capped at 100. With IncrementoPercMinimo 0.5 the range is 0.5
            ' to 100 in steps of 0.5.
            CalibEditors(indice).PercDI.MaxValue = 100
            CalibEditors(indice).PercDI.DisplayFormat = "0.####"

            CalibEditors(indice).PercShiftDI.Value = CalibrationParams(indice, indice_ogg).IncrementoPercShift
            CalibEditors(indice).PercShiftDI.Increment = CalibrationParams(indice, indice_ogg).IncrementoPercMinimo
            CalibEditors(indice).PercShiftDI.MinValue = CalibrationParams(indice, indice_ogg).IncrementoPercMinimo
            CalibEditors(indice).PercShiftDI.MaxValue = 100
            CalibEditors(indice).PercShiftDI.DisplayFormat = "0.####"

        End Sub
        ''' <summary>
        ''' Shows and expands the options splitter of form indice only when the EditOptionsVisible
        ''' setting converts to 1.
        ''' </summary>
        Public Sub UpdateEditOptionsVisibility(ByVal indice As Integer)


            Dim j As Integer = 0
            Try
                Dim tmp As String = AppConstants.VectorDisplayHost.SharedData.Carica_Settaggi(AppConstants.VectorDisplayHost.DeviceManager, MessageHelpers.MessageBoxer.ColourSectionName, "Editor", "EditOptionsVisible", False)
                ' An empty setting counts as 0. A non-numeric one makes CInt throw, the message is
                ' printed, and j stays 0, so the panel is hidden.
                If tmp = "" Then
                    j = 0
                Else
                    j = CInt(tmp)
                End If
            Catch ex As Exception
                CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try

            ' Any other number, such as "2", hides and collapses the panel. CInt rounds, so "1.4"
            ' still converts to 1 and shows it.
            If j = 1 Then
                CalibEditors(indice).GridExpandableSplitter.ExpandableControl.Visible = True
                CalibEditors(indice).GridExpandableSplitter.Expanded = True
            Else
                CalibEditors(indice).GridExpandableSplitter.ExpandableControl.Visible = False
                CalibEditors(indice).GridExpandableSplitter.Expanded = False
            End If

        End Sub
        ''' <summary>
        ''' Runs ApplyComparisonColors with selchange_proibito raised for the duration. The flag is
        ''' always left False afterwards, whatever it was before the call.
        ''' </summary>
        Public Sub SetSelectionSilently(ByVal indice As Integer)

            GridStates(indice).selchange_proibito = True
            ApplyComparisonColors(indice, True, False, False)
            GridStates(indice).selchange_proibito = False

        End Sub

    End Module
End Namespace
