' Drives the calibration grid editor's toolbar and layout for one calibration, selected by index
' into the shared AppState.CalibrationGlobals arrays, and fills that calibration's grid cells.
' UpdateToolbarForItem switches the current object between breakpoint editing and normal viewing.
' Before editing begins it checks AreVectorDimensionsValid, and it calls
' SetCorrectionControlsVisible to swap the correction inputs out and back in.
' UpdateEditableTablesCount reads device limits from the Devices table of the calibration's device
' data set and stores them on the calibration. ProcessObjectCalibrationPoints walks the breakpoint
' cells of an object and pushes each scaled value and tooltip into the grid.
' RefreshCurrentSelection uses the module-level IsMultiSelect flag as a guard, so a call made
' while one is running returns at once.
Namespace App.Calibration
Partial Module CalibrationGridHelper

    ''' <summary>
    ''' Shows or hides, in one step, the absolute and percentage correction fields with their
    ''' separators and labels, plus the direct-input field and its separator, on menu e.
    ''' UpdateToolbarForItem passes False when breakpoint editing starts and True when it ends, so
    ''' the whole set changes together.
    ''' </summary>
    Public Sub SetCorrectionControlsVisible(ByVal e As Integer, ByVal m As Boolean)

        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore_separatore.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_assoluta_valore_etichetta.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore_separatore.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).correzione_percentuale_valore_etichetta.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).Valore_input_diretto_separatore.Visible = m
        AppState.CalibrationGlobals.CalibrationMenus(e).Valore_input_diretto.Visible = m

    End Sub


    ''' <summary>
    ''' Toggles breakpoint editing for the current object of calibration e: it enters edit mode when
    ''' not editing and leaves it when editing. If the current vector does not allow breakpoint
    ''' changes, it only refreshes the grid panel at the end.
    ''' </summary>
    Public Sub UpdateToolbarForItem(ByVal e As Integer)
        Dim m As Integer

        Dim objsub As ToolStripItem

        ' m is the object index used for every OGGETTI_ARRAY lookup and grid call in the rest of
        ' the method.
        m = AppState.CalibrationGlobals.Calibrations(e).indice_oggetto

        If AppState.CalibrationGlobals.Calibrations(e).BPModificabileNelVettoreCorrente Then
            If Not IsEditingBPs(e) Then

                ' When the table differs from its defaults, BUTTON04 stays released and the
                ' method returns at once, skipping the grid panel update at the end.
                If Not AreVectorDimensionsValid(e, m) Then
                    objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON04")
                    Call ToolbarHelpers.ToolbarItemHelper.UncheckItem(objsub)
                    Exit Sub
                End If

                ' Entering edit mode starts by setting the state flag, hiding the correction
                ' inputs and showing BUTTON04 as checked.
                SET_STATO_FASE_EDITAZIONE(e, True)
                SetCorrectionControlsVisible(e, False)

                objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON04")
                Call ToolbarHelpers.ToolbarItemHelper.CheckItem(objsub)

                ' Each chart button that is still checked has its command dispatched here, before
                ' the same buttons are hidden further down. Unchecked buttons are left alone.
                If Is2DChartVisible(e) Then
                    objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON11")
                    If ToolbarHelpers.ToolbarItemHelper.IsItemChecked(objsub) = True Then
                        CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(e, "BUTTON11")
                    End If
                    objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON13")
                    If ToolbarHelpers.ToolbarItemHelper.IsItemChecked(objsub) = True Then
                        CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(e, "BUTTON13")
                    End If
                    objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON12")
                    If ToolbarHelpers.ToolbarItemHelper.IsItemChecked(objsub) = True Then
                        CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(e, "BUTTON12")
                    End If
                End If

                ' The 3D button gets the same treatment, but only while the 3D view is shown.
                If Is3DView(e) Then
                    objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON14")
                    If ToolbarHelpers.ToolbarItemHelper.IsItemChecked(objsub) = True Then
                        CalibrationEditor2.CalibrationFormHelper.DispatchButtonCommand(e, "BUTTON14")
                    End If
                End If


                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON11"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON13"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON12"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON14"), False)

                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON01"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON02"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON03"), False)

                ' Zero height and width collapse the first row and column of Grid_layout. The
                ' leave-edit branch does the same, so they stay collapsed in both modes.
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_layout.RowStyles(0).Height = 0
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_layout.ColumnStyles(0).Width = 0

                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON26"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON40"), False)

                ' A running animation is stopped and the last found cell of object m is
                ' highlighted before the grid is handed to editing.
                If AppState.CalibrationGlobals.Calibrations(e).extern_animation_activeVar Then
                    SetAnimationActive(e, False)
                    HighlightLastFoundCell(e, m)
                End If

                CalibrationGridEditor.BreakpointGridEditor.UpdateToolbarButtons(e, m)

                ' The selected-breakpoint colour and the grid selection are cleared last, so edit
                ' mode starts with no leftover highlight.
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.AzzeraColoreBpSelezionato(m)

                ClearGridSelection(e)
            Else

                ' Leaving edit mode reverses the entry steps: the state flag goes off, the
                ' correction inputs return and BUTTON04 is released.
                SET_STATO_FASE_EDITAZIONE(e, False)

                SetCorrectionControlsVisible(e, True)

                objsub = AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON04")
                Call ToolbarHelpers.ToolbarItemHelper.UncheckItem(objsub)

                ' For 3D objects, the 3D breakpoint panel is set up and the first row of
                ' LayOutVettore is collapsed. The layout is then refreshed so the new height
                ' shows.
                If CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
                CalneZa.OggettoDescrittoreClass).ThreeD_type Then
                    SetBp3dPanel(e, True, "", "")
                    AppState.CalibrationGlobals.CalibrationMenus(e).LayOutVettore.RowStyles(0).Height = 0
                    AppState.CalibrationGlobals.CalibrationMenus(e).LayOutVettore.Refresh()
                End If

                ' Animation changes only when extern_animation_referenceOK holds: it is switched
                ' on for non-3D objects and off for 3D ones.
                If Not CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
                CalneZa.OggettoDescrittoreClass).ThreeD_type Then
                    If AppState.CalibrationGlobals.Calibrations(e).extern_animation_referenceOK Then
                        SetAnimationActive(e, True)
                    End If

                Else
                    If AppState.CalibrationGlobals.Calibrations(e).extern_animation_referenceOK Then
                        SetAnimationActive(e, False)
                    End If
                End If

                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON05"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON06"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON07"), False)

                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_layout.RowStyles(0).Height = 0
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_layout.ColumnStyles(0).Width = 0

                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON26"), False)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON40"), False)

                ' A tipoBP of 2 skips the chart-button block entirely. None of BUTTON11 to
                ' BUTTON14 is then shown, and BUTTON03 keeps whatever visibility it had.
                Dim breakpointType As Byte = CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
                CalneZa.OggettoDescrittoreClass).tipoBP

                If breakpointType <> 2 Then

                    ' A tipondim of 1 shows BUTTON11 alone, and 2 shows BUTTON13, BUTTON12 and
                    ' BUTTON14. Any other value shows none of them, but BUTTON03 is still hidden
                    ' after the Select.
                    Select Case CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
                    CalneZa.OggettoDescrittoreClass).tipondim
                        Case 1

                            AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON11"), True)
                        Case 2

                            AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON13"), True)
                            AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON12"), True)
                            AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON14"), True)
                    End Select

                    AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON03"), False)

                End If

                ' BUTTON01 and BUTTON02 are shown only when the calibration's ReadOnlyFlag is
                ' False and are hidden otherwise.
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON01"), _
                                                                                                                            Not AppState.CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)
                AppState.CalibrationGlobals.CalibrationMenus(e).SetToolbarItemVisibility(AppState.CalibrationGlobals.CalibrationMenus(e).ToolStripVettore.Items("BUTTON02"), _
                                                                                                                            Not AppState.CalibrationGlobals.Calibrations(e).BasicCalibrationInfo.ReadOnlyFlag)

                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.AzzeraColoreBpSelezionato(m)

                ' Moves the current cell to the first visible breakpoints of object m, passing the
                ' bp2 coordinate before the bp1 one.
                AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.SetCurrentCellCoordinates(m, _
                                                                                                        GetFirstBp2Visible(e, m), GetFirstBp1Visible(e, m))


            End If
        End If

        ' This line runs after either branch and when breakpoints are not editable. Only the Exit
        ' Sub above skips it.
        UpdateGridPanelVisibility(e, m)
    End Sub
    ''' <summary>
    ''' Compares the default and displayed value arrays of calibration e cell by cell over object
    ''' m's breakpoint range and returns False at the first difference. It returns True when m is 0
    ''' or every cell matches. It also returns True when either array is too small for e, Bp2Count
    ''' or Bp1Count, in which case it only prints a debug message.
    ''' </summary>
    Public Function AreVectorDimensionsValid(ByVal e As Integer, ByVal m As Integer) As Boolean
        Dim o As Integer
        Dim s As Integer

        AreVectorDimensionsValid = True
        If m = 0 Then Exit Function
        ' Both arrays must reach e in dimension 1, Bp2Count in dimension 2 and Bp1Count in
        ' dimension 3. For example, with Bp2Count 2 and Bp1Count 3, both need upper bounds of at
        ' least 2 and 3 in those dimensions.
        If CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(1) >= e And _
        CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_visualizzato(1) >= e And _
        CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(2) >= CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
        CalneZa.OggettoDescrittoreClass).Bp2Count And _
        CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_default(3) >= CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
        CalneZa.OggettoDescrittoreClass).Bp1Count And _
        CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_visualizzato(2) >= CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
        CalneZa.OggettoDescrittoreClass).Bp2Count And _
        CalibrationEditor.ApplicationModule.ContentArray.UBound_vettore_visualizzato(3) >= CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
        CalneZa.OggettoDescrittoreClass).Bp1Count Then

            ' With Bp2Count 2 and Bp1Count 3, the loops cover 3 by 4, or 12, index pairs. The
            ' origin (0,0) is skipped, leaving 11 compared cells.
            For o = 0 To CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
            CalneZa.OggettoDescrittoreClass).Bp2Count

                For s = 0 To CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
                CalneZa.OggettoDescrittoreClass).Bp1Count
                    If o <> 0 Or s <> 0 Then
                        If CalibrationEditor.ApplicationModule.ContentArray.Vettore_default(e, o, s) <> CalibrationEditor.ApplicationModule.ContentArray.Vettore_visualizzato(e, _
                        o, s) Then

                            AreVectorDimensionsValid = False
                            ' This Exit For leaves only the inner loop; the check after Next stops
                            ' the outer one.
                            Exit For
                        End If
                    End If
                Next
                If AreVectorDimensionsValid = False Then Exit For
            Next
        Else
            CalneZa.CommonModuleAC.SuperDebugPrint("dimensionamento non ancora eseguito")
        End If

    End Function
    ''' <summary>
    ''' Refreshes the toolbar for calibration e's current object when the grid's current cell does
    ''' not supply both breakpoint indexes. IsMultiSelect stays set while the method runs, so a call
    ''' arriving during that time returns without doing anything.
    ''' </summary>
    Public Sub RefreshCurrentSelection(ByVal e As Integer)
        Dim m As Integer
        Dim o As Integer

        If IsMultiSelect Then Exit Sub
        IsMultiSelect = True

        ' While breakpoints are being edited, the grid selection is cleared before the current
        ' cell is read.
        If IsEditingBPs(e) Then
            ClearGridSelection(e)
        End If

        AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetCurrentCellBPsIndexes(o, m)
        ' When either index read back is 0, o is reused to hold the calibration's current object
        ' index. The toolbar is then updated only if that index is above 0.
        If o = 0 Or m = 0 Then

            o = AppState.CalibrationGlobals.Calibrations(e).indice_oggetto
            If o > 0 Then
                CalibrationGridEditor.BreakpointGridEditor.UpdateToolbarButtons(e, o)

            End If


        End If

        IsMultiSelect = False
    End Sub

    ''' <summary>
    ''' Both outcomes of the GetOnlyOneSelected test call HighlightSelectedRowColumn for calibration
    ''' e.
    ''' </summary>
    Public Sub ApplySelectionChange(ByRef e As Integer)
        'colorazione rossa  riga colonna

        If AppState.CalibrationGlobals.CalibrationMenus(e).Grid_Filter.GetOnlyOneSelected Then
            HighlightSelectedRowColumn(e)
        Else
            HighlightSelectedRowColumn(e)
        End If
    End Sub
    ''' <summary>
    ''' Returns how many tables of file type m can be edited online on the device at row o of the
    ''' Devices table. The result is the smaller of the editable and downloadable counts for that
    ''' type, or 0 if the type has no descriptors. For example, editable 5, downloadable 3 and
    ''' descriptors 10 give 3, while descriptors 0 gives 0. Type 5 and any unknown type give 0.
    ''' </summary>
    Public Function GetEditableCalibrationCount(ByVal e As Integer, _
                               ByVal m As Integer, _
                                 ByVal o As Integer) As Integer

        'm=tipo file
        Dim s As Integer
        Dim t As Integer


        Select Case m

            Case 1 'Main

                ' Each field is converted with CType, so a DBNull or non-numeric value raises
                ' InvalidCastException instead of yielding 0.
                s = CalneZa.MathModule.MinOfInt(CType( _
                            AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                            "EditableMainCalibrationCount"), Integer), _
                            CType(AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                            "DownloadableMainCalibrationCount"), Integer))

                t = CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "MainCalibrationDescriptorsCount"), Integer)


                ' A zero descriptor count overrides the minimum, so a type with no descriptors is
                ' reported as having no editable tables.
                If t = 0 Then
                    s = 0
                End If

                Return s

            Case 3 'setup
                s = CalneZa.MathModule.MinOfInt(CType( _
                          AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                          "EditableSetupCalibrationCount"), Integer), _
                          CType( _
                          AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                          "DownloadableSetupCalibrationCount"), Integer))

                t = CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "SetupCalibrationDescriptorsCount"), Integer)


                If t = 0 Then
                    s = 0
                End If

                Return s

            Case 2 'learn
                s = CalneZa.MathModule.MinOfInt(CType( _
                          AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                          "EditableLearnCalibrationCount"), Integer), _
                          CType( _
                          AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                          "DownloadableLearnCalibrationCount"), Integer))

                t = CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "LearnCalibrationDescriptorsCount"), Integer)


                If t = 0 Then
                    s = 0
                End If

                Return s


            Case 5 'grafica
                Return 0


            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Returns the smaller of the editable count and the descriptor count for file type m on device
    ''' row o. Unlike GetEditableCalibrationCount, it ignores the downloadable count. For example,
    ''' editable 8 and descriptors 6 give 6. Type 5 has no case here, so it falls to the default 0
    ''' like any other unknown type.
    ''' </summary>
    Public Function GetCalibrationCountLimit(ByVal e As Integer, _
                               ByVal m As Integer, _
                                 ByVal o As Integer) As Integer

        'm=tipo file

        Select Case m

            Case 1 'Main

                Return CalneZa.MathModule.MinOfInt(CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "EditableMainCalibrationCount"), Integer), _
                    CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "MainCalibrationDescriptorsCount"), Integer))

            Case 3 'setup

                Return CalneZa.MathModule.MinOfInt(CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "EditableSetupCalibrationCount"), Integer), _
                    CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "SetupCalibrationDescriptorsCount"), Integer))

            Case 2 'learn

                Return CalneZa.MathModule.MinOfInt(CType( _
                   AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "EditableLearnCalibrationCount"), Integer), _
                    CType( _
                    AppState.CalibrationGlobals.Calibrations(e).CalibECTDevicesXMLClassObj.DevicesDataSet.Tables("Devices").Rows(o)( _
                    "LearnCalibrationDescriptorsCount"), Integer))


            Case Else
                Return 0
        End Select

    End Function
    ''' <summary>
    ''' Stores on calibration e the number of tables of file type m that can be edited online for
    ''' its selected device. The count is reset to 0 first and stays 0 when no device path is set.
    ''' Otherwise GetDevice_Index turns the path into a row index, and GetEditableCalibrationCount
    ''' supplies the value.
    ''' </summary>
    Public Sub UpdateEditableTablesCount(ByVal e As Integer, ByVal m As Integer)
        Dim s As Integer
        Dim o As Integer

        AppState.CalibrationGlobals.Calibrations(e).Set_Numero_Tabelle_Editabili_online(0)

        If AppState.CalibrationGlobals.Calibrations(e).Device_selezionato_fullPathDeviceName = "" Then
            AppState.CalibrationGlobals.Calibrations(e).Set_Numero_Tabelle_Editabili_online(0)
        Else
            s = CalibrationEditor.ApplicationModule.SharedData.GetDevice_Index(AppState.CalibrationGlobals.Calibrations(e).Device_selezionato_fullPathDeviceName)

            o = GetEditableCalibrationCount(e, m, s)
            AppState.CalibrationGlobals.Calibrations(e).Set_Numero_Tabelle_Editabili_online(o)
        End If


    End Sub
    ''' <summary>
    ''' Fills the grid of calibration e with the scaled value and tooltip of each breakpoint cell of
    ''' object m. Some descriptor flags move the start of an axis from 0 to 1, and the origin cell
    ''' (0,0) is never processed.
    ''' </summary>
    Public Sub ProcessObjectCalibrationPoints(ByVal e As Integer, ByVal m As Integer)


        Dim s As Integer
        Dim o As CalneZa.OggettoDescrittoreClass = AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m)

        Dim t As Integer
        Dim u As Integer
        Dim v As Double
        Dim w As ULong

        Dim x As Double
        Dim y As ULong
        Dim z As Integer = 0

        ' z is the first bp2 index. Any of AsseCondiviso, ArrayConAssiCondivisi, Equispaziato or
        ' BpVirtuali sets it to 1, which skips bp2 index 0.
        If CType(o, _
            CalneZa.OggettoDescrittoreClass).AsseCondiviso Or _
                      CType(o, _
                            CalneZa.OggettoDescrittoreClass).ArrayConAssiCondivisi Or _
                            CType(o, _
                            CalneZa.OggettoDescrittoreClass).Equispaziato Or _
                            CType(o, _
                            CalneZa.OggettoDescrittoreClass).BpVirtuali Then
            z = 1
        End If

        Dim firstBp1 As Integer = 0
        ' firstBp1 is the first bp1 index and becomes 1 for tipondim 1 or for
        ' ArrayConAssiCondivisi, Equispaziato or BpVirtuali. AsseCondiviso moves only the bp2
        ' start, and tipondim 1 moves only the bp1 start.
        If CType(o, _
            CalneZa.OggettoDescrittoreClass).tipondim = 1 Or _
        CType(o, _
              CalneZa.OggettoDescrittoreClass).ArrayConAssiCondivisi Or _
              CType(o, _
              CalneZa.OggettoDescrittoreClass).Equispaziato Or _
               CType(o, _
              CalneZa.OggettoDescrittoreClass).BpVirtuali Then
            firstBp1 = 1
        End If

        ' bp1 is the outer loop and bp2 the inner one. For example, with tipondim 1, Bp1Count 2,
        ' Bp2Count 3 and no flags, n1 runs 1 to 2 and n2 runs 0 to 3, giving 8 cells. Because n1
        ' is never 0 in that case, the origin test never skips a cell.
        For n1 As Integer = firstBp1 To CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
            CalneZa.OggettoDescrittoreClass).Bp1Count


            For n2 As Integer = z To CType(AppState.CalibrationGlobals.Calibrations(e).OGGETTI_ARRAY(m), _
            CalneZa.OggettoDescrittoreClass).Bp2Count

                ' The helpers take bp2 before bp1. The type code and scaled values are computed
                ' for every visited cell, but cells are written to the grid only when
                ' IsVectorFlagSet(e) is true.
                If n2 > 0 Or n1 > 0 Then

                    t = GetDataTypeCode(e, m, n2, n1)


                    ComputeScaledValues(e, m, n2, n1, t, v, x, w, y)

                    If IsVectorFlagSet(e) Then
                        SetCellDisplayValue(e, n2, n1, v, m, t)
                        UpdateCellToolTip(e, n2, n1, t)
                    End If

                End If

            Next

        Next


        o = Nothing

    End Sub
End Module
End Namespace
