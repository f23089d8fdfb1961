' Drives the calibration editor's view state: switching the 2D chart, 3D view and grid on or off,
' and closing or hiding an editor window. Every routine takes a Form_index into the parallel
' CalibrationGlobals.Calibrations and CalibrationMenus arrays. It reads the selected object index
' indice_oggetto, where a negative value means nothing is selected, and updates that OGGETTI_ARRAY
' entry's visibility flags and the matching ToolStripVettore buttons. The view routines then
' finish with UpdateChartVisibility, or with HideFilterGrid when no object is selected. Closing
' and hiding both start with LoadCalibrationForm, and if it reports an error the form-specific
' teardown is skipped. HideCalibrationForm also removes the editor from its splitter or tab host
' and closes the communication server once no other TabelType 1 editor still has communication
' initialized.
Imports CalneZa
Imports AppState
Imports App.Calibration
Imports ToolbarHelpers
Imports ChartLayoutHelpers
Imports ChartVisibilityHelpers
Imports ApplicationState
Imports AppForms
Imports MainMenuUi
Imports ServerStatus
Imports Calibration.Comparison
Imports Calibration.Utilities
Imports CalibrationEditor
Imports FileChangeNotifier
Imports CalibrationFiles

Namespace CalibrationEditor2
    Partial Module CalibrationFormHelper
        ''' <summary>
        ''' Switches the 2D chart mode for the selected object, using StripRC as the mode marker. If
        ''' StripRC is 3 while the 2D chart is visible, the mode is switched off: BUTTON13 is
        ''' enabled and TwoDChartIsVisible is cleared. Any other state switches it on, setting
        ''' StripRC to 3 and TwoDChartIsVisible to True. Example: with the 2D chart visible, the
        ''' grid hidden and StripRC 2, BUTTON12 is enabled first; the later test then sees 2, which
        ''' is not 3, and switches the mode on.
        ''' </summary>
        Sub RefreshCalibrationToolbar(ByVal Form_index As Integer)
            Dim OldI As Integer

            ' Index into OGGETTI_ARRAY; every access below is guarded by OldI >= 0, so a negative
            ' value only skips the per-object flags.
            OldI = CalibrationGlobals.Calibrations(Form_index).indice_oggetto

            If CalibrationGridHelper.Is2DChartVisible(Form_index) Then
                If Not CalibrationGridHelper.IsGridVisible(Form_index) Then
                    ' 2D chart showing without the grid: with StripRC 2 the code enables BUTTON12,
                    ' clears the 2D flag and carries on. Otherwise it disables BUTTON13 and
                    ' returns, leaving every later button and flag untouched.
                    If OldI >= 0 AndAlso CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).StripRC = 2 Then
                        Dim o As ToolStripItem
                        o = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON12")
                        ToolbarItemHelper.SetToolbarItemEnable(o)
                        If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).TwoDChartIsVisible = False
                    Else
                        Dim o As ToolStripItem
                        o = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON13")
                        ToolbarItemHelper.SetToolbarItemDisable(o)
                        Exit Sub
                    End If
                Else
                    ' Grid and 2D chart both showing: with StripRC 2, BUTTON12 is disabled and the
                    ' 2D flag cleared. In every case execution falls through to the common part
                    ' below.
                    If OldI >= 0 AndAlso CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).StripRC = 2 Then
                        Dim o As ToolStripItem

                        o = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON12")
                        ToolbarItemHelper.SetToolbarItemDisable(o)
                        If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).TwoDChartIsVisible = False
                    End If
                End If
            Else
                ' No 2D chart: unless ChartModeManager reports the button as pushed, only BUTTON13
                ' is enabled and the routine returns early.
                If Not ChartModeManager.Calib_Form_IsButtonPushed(Form_index) Then
                    Dim o As ToolStripItem

                    o = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON13")
                    ToolbarItemHelper.SetToolbarItemEnable(o)
                    Exit Sub
                End If
            End If

            ' Common part, reached only through the branches that did not return. BUTTON14 is
            ' enabled and the 3D flag cleared, so this routine never leaves the 2D and 3D flags
            ' set together.
            Dim Old As ToolStripItem
            Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON14")
            ToolbarItemHelper.SetToolbarItemEnable(Old)

            If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).ThreeDChartIsVisible = False

            ' Chooses between switching the mode on and off. OrElse short-circuits, so
            ' OGGETTI_ARRAY(OldI) is only indexed when OldI is non-negative.
            If Not CalibrationGridHelper.Is2DChartVisible(Form_index) OrElse OldI < 0 OrElse CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).StripRC <> 3 Then
                'metto i pulsanti da premuto a premibile, solo se sono nel menù tab a sinistra oppure se il pulsante è disattivato
                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).StripRC = 3
                ChartModeManager.Calib_Form_EnableButton(Form_index)
                Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON11")
                ToolbarItemHelper.SetToolbarItemEnable(Old)
                Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON12")
                ToolbarItemHelper.SetToolbarItemEnable(Old)
                Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON13")
                ToolbarItemHelper.SetToolbarItemDisable(Old)

                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).TwoDChartIsVisible = True

                ' BUTTON04 stays hidden while the 2D mode is on.
                CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), False)
            Else
                Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON13")
                ToolbarItemHelper.SetToolbarItemEnable(Old)

                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).TwoDChartIsVisible = False

                ' Off branch: BUTTON04 is shown again only when breakpoints are editable in the
                ' current vector, and then only for a calibration that is not read-only.
                If CalibrationGlobals.Calibrations(Form_index).BPModificabileNelVettoreCorrente Then
                    CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), Not (CalibrationGlobals.Calibrations(Form_index).BasicCalibrationInfo.ReadOnlyFlag))
                End If
            End If

            ' Applies the flags set above to the selected object's charts, or hides the filter
            ' grid when no object is selected.
            If OldI < 0 Then
                CalibrationGridHelper.HideFilterGrid(Form_index)
            Else
                CalibrationGridHelper.UpdateChartVisibility(Form_index, OldI)
            End If

            ' Evaluated again rather than reusing the first result, because the flags and chart
            ' visibility have changed since then. Tooltips and graph sync run only if a 2D chart
            ' is showing afterwards.
            If CalibrationGridHelper.Is2DChartVisible(Form_index) Then
                ChartModeManager.GridShowTooltips(Form_index, MouseButtons.Left)
                ChartModeManager.Chart2DSyncGraph(Form_index)
            End If
        End Sub

        ''' <summary>
        ''' Switches the 3D view. When it is already showing, only the 3D flag is cleared, and
        ''' BUTTON04 is restored by the same editable/read-only rule used for the 2D mode. Otherwise
        ''' the 3D view goes ahead only if HasEnoughVisibleBreakpoints passes; in that case the 2D
        ''' flag is cleared, the 3D flag set and the 3D chart made visible.
        ''' </summary>
        Sub ApplyThreeDView(ByVal Form_index As Integer)
            Dim OldI As Integer
            Dim Old As ToolStripItem

            OldI = CalibrationGlobals.Calibrations(Form_index).indice_oggetto

            If CalibrationGridHelper.Is3DView(Form_index) Then
                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).ThreeDChartIsVisible = False
                If CalibrationGlobals.Calibrations(Form_index).BPModificabileNelVettoreCorrente Then
                    CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), Not (CalibrationGlobals.Calibrations(Form_index).BasicCalibrationInfo.ReadOnlyFlag))
                End If
            Else
                ' This early exit also skips the final chart-visibility update, so only BUTTON14
                ' changes when the 3D view is refused.
                If Not HasEnoughVisibleBreakpoints(Form_index, OldI) Then
                    Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON14")
                    ToolbarItemHelper.SetToolbarItemEnable(Old)
                    Exit Sub
                End If

                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).TwoDChartIsVisible = False
                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).ThreeDChartIsVisible = True
                ChartVisibilityService.SetChart3DVisible(Form_index, True)

                ' BUTTON04 stays hidden while the 3D view is shown, as in the 2D mode.
                CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), False)
            End If

            If OldI < 0 Then
                CalibrationGridHelper.HideFilterGrid(Form_index)
            Else
                CalibrationGridHelper.UpdateChartVisibility(Form_index, OldI)
            End If
        End Sub

        ''' <summary>
        ''' Switches the grid on or off, but never hides it when it is the only view left. In that
        ''' case (grid visible with neither 2D nor 3D) it just disables BUTTON10 and returns. Hiding
        ''' the grid clears GridIsVisible and hides BUTTON04; showing it sets GridIsVisible and
        ''' raises MandatoryGridRefresh.
        ''' </summary>
        Sub ToggleGridView(ByVal Form_index As Integer)
            Dim OldI As Integer

            Dim Old As ToolStripItem
            Dim Actual As ToolStripItem

            OldI = CalibrationGlobals.Calibrations(Form_index).indice_oggetto

            If CalibrationGridHelper.IsGridVisible(Form_index) And Not CalibrationGridHelper.Is2DChartVisible(Form_index) And Not CalibrationGridHelper.Is3DView(Form_index) Then
                Actual = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON10")
                ToolbarItemHelper.SetToolbarItemDisable(Actual)
                Exit Sub
            ElseIf CalibrationGridHelper.IsGridVisible(Form_index) Then
                Old = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON10")
                ToolbarItemHelper.SetToolbarItemEnable(Old)

                ' Called while LastBp1_trovato and LastBp2_trovato still hold their values; both
                ' are reset to 0 right after.
                CalibrationGridHelper.HighlightLastFoundCell(Form_index, OldI)

                CalibrationGlobals.Calibrations(Form_index).LastBp2_trovato = 0
                CalibrationGlobals.Calibrations(Form_index).LastBp1_trovato = 0
                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).GridIsVisible = False

                CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), False)

                CalibrationGridHelper.UpDwnEnableDisable()
            Else
                Actual = CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON10")
                ToolbarItemHelper.SetToolbarItemDisable(Actual)

                If OldI >= 0 Then CalibrationGlobals.Calibrations(Form_index).OGGETTI_ARRAY(OldI).GridIsVisible = True

                CalibrationGlobals.Calibrations(Form_index).MandatoryGridRefresh = True

                'se Form.BPModificabileNelVettoreCorrente disabilita il tastino
                If CalibrationGlobals.Calibrations(Form_index).BPModificabileNelVettoreCorrente Then
                    ' And does not short-circuit, so all three operands are evaluated. BUTTON04 is
                    ' visible only when the calibration is writable and neither a 2D chart nor the
                    ' 3D view is showing; for example, a writable calibration with 2D on gives
                    ' False.
                    CalibrationGlobals.CalibrationMenus(Form_index).SetToolbarItemVisibility((CalibrationGlobals.CalibrationMenus(Form_index).ToolStripVettore.Items("BUTTON04")), Not (CalibrationGlobals.Calibrations(Form_index).BasicCalibrationInfo.ReadOnlyFlag) And Not CalibrationGridHelper.Is2DChartVisible(Form_index) And Not CalibrationGridHelper.Is3DView(Form_index))
                End If

                CalibrationGridHelper.UpDwnEnableDisable()
            End If

            If OldI < 0 Then
                CalibrationGridHelper.HideFilterGrid(Form_index)
            Else
                CalibrationGridHelper.UpdateChartVisibility(Form_index, OldI)
            End If
        End Sub

        ''' <summary>
        ''' Commits the form through LoadCalibrationForm before closing. On success it marks the
        ''' descriptor tree unloaded, refreshes the comparison menus and stores the working
        ''' directory DIRTROVATA_EDITOR under Editor/Path. The main menus and server status are
        ''' refreshed whether or not the commit failed.
        ''' </summary>
        Sub CloseCalibrationEditor(ByVal Form_index As Integer)
            Dim Er As Boolean

            LoadCalibrationForm(Form_index, Er, False)

            If Not Er Then
                CalibrationGlobals.Calibrations(Form_index).AlberoDescrittoreCaricato = False
                ComparisonHelpers.RefreshMenus(False)
                CalibrationGridHelper.UpDwnEnableDisable()

                ' Scrive nel db la Path di lavoro
                ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.AppDataLocalPath, "Editor", "Path", CalibrationGlobals.Calibrations(Form_index).DIRTROVATA_EDITOR, False, False)

            End If


            Dim s As Boolean = AppRoot.MainForms.MainWindow.SideMenuShortCut.Enabled
            MainMenuManager.UpdateCalibrationMenus()
            MainMenuManager.UpdateMainMenuState()
            StatusBarUpdater.UpdateServerIpStatus()
        End Sub

        ''' <summary>
        ''' Hides an editor and releases its resources, but only after LoadCalibrationForm succeeds;
        ''' if Er comes back True, the form is left as it was. NoUnloadFlg suppresses the start
        ''' panel, which is otherwise shown once no editor window remains loaded.
        ''' </summary>
        Sub HideCalibrationForm(ByVal Form_index As Integer, ByRef Er As Boolean, Optional ByVal NoUnloadFlg As Boolean = False)
            LoadCalibrationForm(Form_index, Er, False)

            If Not Er Then
                If CalibrationGlobals.Calibrations(Form_index).ReferenceCalibrationLoaded Then
                    ' A loaded reference calibration is hidden first through this same routine.
                    ' The literal False is passed for its ByRef error flag, so VB uses a temporary
                    ' and that form's error result is not seen here.
                    HideCalibrationForm(CalibrationGlobals.Calibrations(Form_index).ReferenceCalibrationIndex, False)
                End If

                CalibrationGlobals.CalibrationMenus(Form_index).Visible = False
                CalibrationGlobals.Calibrations(Form_index).FormLoaded = False

                CalibrationGlobals.Calibrations(Form_index).ReferenceCalibrationLoaded = False
                CalibrationGlobals.Calibrations(Form_index).ReferenceCalibrationType = False
                ' -1 marks that no reference calibration is attached.
                CalibrationGlobals.Calibrations(Form_index).ReferenceCalibrationIndex = -1
                CalibrationGlobals.Calibrations(Form_index).AlberoDescrittoreCaricato = False
                ComparisonHelpers.RefreshMenus(False)
                CalibrationGridHelper.UpDwnEnableDisable()

                ' Detaches the editor from its host. Layout mode 0 is the two-panel splitter; any
                ' other value means the tab control.
                If Not CalibrationGlobals.CalibrationMenus(Form_index).Parent Is Nothing Then
                    If CalibrationWindowModule.CalibrationLayoutMode = 0 Then
                        If CalibrationGlobals.CalibrationMenus(Form_index).Parent.Equals(AppRoot.MainForms.MainWindow.CalibSplitter.Panel1) Then
                            AppRoot.MainForms.MainWindow.CalibSplitter.Panel1.Controls.Clear()
                            'Se ho chiuso solo l'ultima finestra aperta
                            If AppRoot.MainForms.MainWindow.CalibSplitter.Panel2.Controls.Count = 1 Then
                                ' With Panel1 emptied and exactly one editor left in Panel2, that
                                ' editor is moved into Panel1. Adding a control to another
                                ' container removes it from its old parent. Panel2 is then cleared
                                ' and collapsed, so the remaining editor ends up in the first
                                ' panel.
                                AppRoot.MainForms.MainWindow.CalibSplitter.Panel1.Controls.Add(AppRoot.MainForms.MainWindow.CalibSplitter.Panel2.Controls.Item(0))
                                AppRoot.MainForms.MainWindow.CalibSplitter.Panel2.Controls.Clear()
                                AppRoot.MainForms.MainWindow.CalibSplitter.Panel2Collapsed = True
                            Else
                                ' Panel2 is empty or holds more than one control, so the emptied
                                ' Panel1 is collapsed instead.
                                AppRoot.MainForms.MainWindow.CalibSplitter.Panel1Collapsed = True
                            End If
                        Else
                            AppRoot.MainForms.MainWindow.CalibSplitter.Panel2.Controls.Clear()
                            AppRoot.MainForms.MainWindow.CalibSplitter.Panel2Collapsed = True
                        End If
                    Else
                        ' With two tabs, the page hosting this editor is removed. With any other
                        ' count, page 0 is emptied and the whole tab control hidden, so the last
                        ' page itself is kept.
                        If AppRoot.MainForms.MainWindow.CalibTab.TabPages.Count = 2 Then
                            If CalibrationGlobals.CalibrationMenus(Form_index).Parent.Equals(AppRoot.MainForms.MainWindow.CalibTab.TabPages(0)) Then
                                AppRoot.MainForms.MainWindow.CalibTab.TabPages.RemoveAt(0)
                            Else
                                AppRoot.MainForms.MainWindow.CalibTab.TabPages.RemoveAt(1)
                            End If
                        Else
                            AppRoot.MainForms.MainWindow.CalibTab.TabPages(0).Controls.Clear()
                            AppRoot.MainForms.MainWindow.CalibTab.Visible = False
                        End If
                    End If
                End If

                AdjustFormMinimumWidth()
                ' And evaluates both sides; the start panel appears only when the count is 0 and
                ' NoUnloadFlg is False.
                If CalibrationWindowModule.CountLoadedEditorWindows() = 0 And Not NoUnloadFlg Then ApplicationModule.ShowStartPanel()

                ' Scrive nel db la Path di lavoro
                ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.AppDataLocalPath, "Editor", "Path", CalibrationGlobals.Calibrations(Form_index).DIRTROVATA_EDITOR, False, False)
                Dim s As Boolean
                ' SideMenuShortCut is disabled for the duration of ResetCommunication and then set
                ' back to its earlier value, not forced to True.
                s = AppRoot.MainForms.MainWindow.SideMenuShortCut.Enabled
                AppRoot.MainForms.MainWindow.SideMenuShortCut.Enabled = False
                CalibrationUtilities.ResetCommunication(Form_index)
                AppRoot.MainForms.MainWindow.SideMenuShortCut.Enabled = s

                ' The form's communication and device objects are disposed after communication has
                ' been reset.
                CalibrationGlobals.Calibrations(Form_index).ECTCommObj.Dispose()
                CalibrationGlobals.Calibrations(Form_index).CalibECTDevicesXMLClassObj.Dispose()


                ' Looks for another loaded editor with TabelType 1 whose communication is
                ' initialized; the first match ends the scan.
                Dim ThereAreOtherEditorCalibOpenedFlg As Boolean = False

                For counter As Integer = 0 To CShort(UBound(CalibrationGlobals.Calibrations))
                    If counter <> Form_index Then
                        If CalibrationGlobals.Calibrations(counter).FormLoaded Then
                            If CalibrationGlobals.Calibrations(counter).BasicCalibrationInfo.TabelType = 1 Then
                                If CalibrationGlobals.Calibrations(counter).ComunicazioneInizializzata Then
                                    ThereAreOtherEditorCalibOpenedFlg = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next

                ' Only when no such editor remains is the communication server closed, once for
                ' each calibration slot whose ECTCommObj is not Nothing.
                If Not ThereAreOtherEditorCalibOpenedFlg Then
                    For counter As Integer = 0 To CShort(UBound(CalibrationGlobals.Calibrations))
                        If CalibrationGlobals.Calibrations(counter).ECTCommObj IsNot Nothing Then
                            CalibrationGlobals.Calibrations(counter).ECTCommObj.SCO_ChiudiServerComunicazione()
                        End If
                    Next
                End If

            End If
        End Sub

        ''' <summary>
        ''' Refreshes the main menus and status bar, then re-applies the layout mode to every loaded
        ''' editor, passing each form's IsVectorFlagSet result.
        ''' </summary>
        Sub RefreshAllForms()
            Dim i As Integer

            MainMenuManager.UpdateCalibrationMenus()
            MainMenuManager.UpdateMainMenuState()
            StatusBarUpdater.UpdateServerIpStatus()

            For i = 0 To UBound(CalibrationGlobals.Calibrations)
                If CalibrationGlobals.Calibrations(i).FormLoaded Then
                    CalibrationGridHelper.SetLayoutMode(i, CalibrationGridHelper.IsVectorFlagSet(i))
                End If
            Next
        End Sub

        'Legge i dati dalla Form ed effettua i controlli sulla validità dei valori, se Old=true è in modifica
        Sub LoadCalibrationForm(ByVal Form_index As Integer, ByRef Err As Boolean, ByVal Old As Boolean)
            ' Err is only ever set to True here and never cleared, so callers must pass it in as
            ' False. Nothing is read while a save is in progress. TabelType 0 goes through
            ' Azioni_ChangeFromFantocci_To_Distribuzione, which can report an error; TabelType 1
            ' sends the calibration command; any other value does neither.
            Try
                If CalibrationGridHelper.IsSavingCalibration Then
                    Err = True
                    Exit Sub
                End If

                Dim OldI As Integer

                OldI = CalibrationGlobals.Calibrations(Form_index).indice_oggetto

                CalibrationGridHelper.EditCalibrationObject(AppRoot.MainForms.MainWindow, Form_index, OldI)

                Select Case CalibrationGlobals.Calibrations(Form_index).BasicCalibrationInfo.TabelType
                    Case 0
                        CalibrationGridHelper.Azioni_ChangeFromFantocci_To_Distribuzione(Form_index, CalibrationGlobals.Calibrations(Form_index).BasicCalibrationInfo.TabelType, Err, Old)
                        ' On error the remaining steps are skipped, so StatoDatiModificati stays
                        ' as it was and the view is not reset.
                        If Err Then Exit Sub
                    Case 1
                        CalibrationGridHelper.SendCalibrationCommand(Form_index, False)
                End Select

                ' Reached only once the commit for the table type has succeeded, so the data is
                ' marked as unmodified.
                CalibrationGlobals.Calibrations(Form_index).StatoDatiModificati = False

                CalibrationWindowModule.SaveWindowDisplaySettings(Form_index)
                CalibrationGridHelper.HideFilterGrid(Form_index)

                ' Assigned True and then False in sequence; after a successful load it always ends
                ' False.
                CalibrationGridHelper.IsCollapsed = True
                CalibrationGridHelper.IsCollapsed = False

                CalibrationLoader.ResetCalibrationView(Form_index)
            Catch ex As Exception
                ' Exceptions are printed and Err is set, so callers skip their closing steps.
                CommonModuleAC.SuperDebugPrint(ex.Message)
                Err = True
            End Try
        End Sub


        ''' <summary>
        ''' Stores the filter grid's current cell and selected cells in this form's
        ''' SituazioneArrayCalibrazione. Its Currow/CurCol pair and its Selezionati field are passed
        ''' as the arguments that receive them.
        ''' </summary>
        Public Sub SaveGridSelection(ByVal Form_index As Integer)

            'Finding the currow and curcol 
            CalibrationGlobals.CalibrationMenus(Form_index).Grid_Filter.GetCurrentCellBPsIndexes(CalibrationGlobals.CalibrationMenus(Form_index).SituazioneArrayCalibrazione.Currow, CalibrationGlobals.CalibrationMenus(Form_index).SituazioneArrayCalibrazione.CurCol)

            CalibrationGlobals.CalibrationMenus(Form_index).Grid_Filter.GetSelectedCells(CalibrationGlobals.CalibrationMenus(Form_index).SituazioneArrayCalibrazione.Selezionati)

        End Sub


    End Module
End Namespace
