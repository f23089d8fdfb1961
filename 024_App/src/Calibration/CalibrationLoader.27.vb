' Keeps the calibration editor's grids, charts, toolbars and selection in step with per-editor
' state, where the index e selects the form in CalibEditors and its flags in GridStates, and the
' index m selects the object descriptor in CalibrationParams. Several methods switch off an event
' guard (eventEnabled or extern_inibisci_evento_modifica_selezione), call the grid, and switch it
' back on, so the grid's own handlers do not react to changes made in code. ApplyViewVisibility
' works out which views are shown from the object's flags, sets up the panels and buttons, and
' stores the result in GridStates. Is2dViewVisible, Is3dViewVisible and IsVectorFlagSet read that
' stored state back.
Imports CalneZa
Imports AppContext.AppState
Imports AppConstants.VectorDisplayHost
Imports AppConstants.VectorDisplayHost.VectorDisplayService
Imports ToolStripHelper.ToolbarItemHelper

Namespace Calibration
Partial Friend Module CalibrationLoader

    ''' <summary>
    ''' Sets the breakpoint counts on the main grid while eventEnabled is False, so handlers that
    ''' check the flag ignore the resize. There is no Try/Finally, so if SetBPsCount throws, the
    ''' flag stays False.
    ''' </summary>
    Public Sub UpdateBpCountWithoutEvents(e As Int32, m As Int32, o As Int32, s As String) 'SetBPSize
        CalibEditors(e).eventEnabled = False
        CalibEditors(e).Grid_Filter.SetBPsCount(m, o, s)
        CalibEditors(e).eventEnabled = True

    End Sub

    Public Sub ReservedFlagHandlerOne(e As Int32, m As Boolean)
    End Sub

    Public Sub ReservedFlagHandlerTwo(e As Int32, m As Boolean)
    End Sub

    ''' <summary>
    ''' Each of these three methods puts one grid's column header back to its standard height: the
    ''' main grid, the breakpoint row grid and the breakpoint column grid.
    ''' </summary>
    Public Sub ResetGridHeaderHeight(e As Int32)
        CalibEditors(e).Grid_Filter.SetStandardColumnHeaderHeight()
    End Sub
    Public Sub ResetBpRowHeaderHeight(e As Int32)
        CalibEditors(e).BPGrid_Row0_Filter.SetStandardColumnHeaderHeight()
    End Sub
    Public Sub ResetBpColumnHeaderHeight(e As Int32)
        CalibEditors(e).BPGrid_Column0_Filter.SetStandardColumnHeaderHeight()
    End Sub

    ''' <summary>
    ''' Builds the tooltip for grid cell (m, o) using row descriptor s of the object currently
    ''' shown. Row or column 0 are header cells, and an object index of 0 means nothing is loaded,
    ''' so neither gets a tooltip.
    ''' </summary>
    Public Sub UpdateCellTooltip(e As Int32, m As Int32, o As Int32, s As Int32)
        'ShowToolTipOnCellGrid

        'evita i tooltip inutili
        If (m = 0 Or o = 0) Then Exit Sub
        Dim indice As Integer = GridStates(e).indice_oggetto
        If indice = 0 Then Exit Sub
        Dim sTemp As String = ""
        Dim sTemp_VisualOffset As String = ""
        Dim Temp_Val, TempVal_visualOffset, Temp_Val_default As Integer
        Dim f, f_visualOffset, f_default As Double
        Dim obj As OggettoDescrittoreClass
        obj = CalibrationParams(e, indice)

        'Ricavo il defauttvalue
        If (GridStates(e).ReferenceCalibrationLoaded) Then
            ' When a reference calibration is loaded, the default comes from that calibration's
            ' slot instead of editor e's own.
            Temp_Val_default = vettore_default(GridStates(e).ReferenceCalibrationIndex, m, o)
        Else
            Temp_Val_default = vettore_default(e, m, o)
        End If
        ' The stored raw value and the displayed raw value (which carries the visual offset) are
        ' read separately, then turned into engineering values using the row's byte size and
        ' signedness.
        Temp_Val = vettore(e, m, o)
        TempVal_visualOffset = vettore_visualizzato(e, m, o)
        f_default = ConvertRawToValue(Temp_Val_default, obj.riga(s), obj.BytesSingolaVar, obj.Signed)
        f = ConvertRawToValue(Temp_Val, obj.riga(s), obj.BytesSingolaVar, obj.Signed)
        f_visualOffset = ConvertRawToValue(TempVal_visualOffset, obj.riga(s), obj.BytesSingolaVar, obj.Signed)

        sTemp = FORMATTA_VALORE(f, obj.riga(s).Format)
        sTemp_VisualOffset = FORMATTA_VALORE(f_visualOffset, obj.riga(s).Format)

        CalibEditors(e).Grid_Filter.SetCellToolTipText(m, o, sTemp_VisualOffset)

        ' The check compares the converted doubles, not the formatted text. If they are equal,
        ' only the displayed value is shown. Otherwise the stored value follows in brackets, for
        ' example "12.50 (10.00)". Two values that format alike but differ slightly still get the
        ' bracket.
        If (f = f_visualOffset) Then
            CalibEditors(e).Grid_Filter.SetCellToolTipText(m, o, sTemp_VisualOffset)
        Else
            CalibEditors(e).Grid_Filter.SetCellToolTipText(m, o, sTemp_VisualOffset & " (" & sTemp & ")")
        End If
        obj = Nothing

    End Sub
    Public Function IsInBpEditPhase(e As Int32) As Boolean
        Return GridStates(e).BPsInFaseEditazione
    End Function
    ''' <summary>
    ''' The edit menu and its separator share one condition, so they always appear and disappear
    ''' together. They are visible only when the form and calibration are loaded, vector view is on,
    ''' breakpoint editing is off, and panel 2 of MainVarSplit is expanded.
    ''' </summary>
    Public Sub SetBpEditPhase(e As Int32, m As Boolean)
        GridStates(e).BPsInFaseEditazione = m
        CalibEditors(e).modificamenu_separator.Visible = _
             GridStates(e).FormLoaded And _
             GridStates(e).CalibrazioneCaricata And _
             GridStates(e).Vettoreflag And (Not GridStates(e).BPsInFaseEditazione) And Not (CalibEditors(e).MainVarSplit.Panel2Collapsed)
        CalibEditors(e).modificamenu.Visible = _
            GridStates(e).FormLoaded And _
            GridStates(e).CalibrazioneCaricata And _
            GridStates(e).Vettoreflag And (Not GridStates(e).BPsInFaseEditazione) And Not (CalibEditors(e).MainVarSplit.Panel2Collapsed)

    End Sub


    ''' <summary>
    ''' Keeps the selection inside the visible part of the breakpoint axes for object m, then always
    ''' refreshes the selection status once at the end.
    ''' </summary>
    Public Sub SyncBpSelection(e As Int32, m As Int32)

        Dim RiferimentoNuovoBp2_Selezionato_Base0 As Int32
        Dim RiferimentoNuovoBp1_Selezionato_Base0 As Int32

        RiferimentoNuovoBp2_Selezionato_Base0 = GetFirstBp2Visible(e, m)
        RiferimentoNuovoBp1_Selezionato_Base0 = GetFirstBp1Visible(e, m)


        ' In breakpoint edit mode, each selected index below the first visible one is raised to
        ' it. For example, with first visible 3 and selected 1, the selection becomes 3. Then the
        ' grid is checked so that only one breakpoint stays selected.
        If (GridStates(e).BPsInFaseEditazione) Then

            '      TASTI FRECCIA INIBITI
            'il controllo osservante il punto e la selzione deve essere fatto 
            'solo n modalita editor!
            If CalibEditors(e).Bp2_Selezionato_Base1 < RiferimentoNuovoBp2_Selezionato_Base0 Then CalibEditors(e).Bp2_Selezionato_Base1 = RiferimentoNuovoBp2_Selezionato_Base0
            If CalibEditors(e).Bp1_Selezionato_Base1 < RiferimentoNuovoBp1_Selezionato_Base0 Then CalibEditors(e).Bp1_Selezionato_Base1 = RiferimentoNuovoBp1_Selezionato_Base0

            CalibEditors(e).Grid_Filter.VerificaSoloUnBpSelezionato(m)
        Else
            ' Outside edit mode, cells at coordinates that are not visible are deselected while
            ' the selection-change event is suppressed. UpdateSelectionStatus then reports the
            ' final state once.
            CalibEditors(e).extern_inibisci_evento_modifica_selezione = True
            CalibEditors(e).Grid_Filter.DeselectCellsOnInvisibleCoordinates(RiferimentoNuovoBp2_Selezionato_Base0, RiferimentoNuovoBp1_Selezionato_Base0)
            CalibEditors(e).extern_inibisci_evento_modifica_selezione = False
        End If

        CalibrationGrid.CalibrationGridCommands.UpdateSelectionStatus(e, CalibEditors(e))
    End Sub

    Public Function GetFirstBp1Visible(e As Int32, m As Int32) As Int32 'PrimoBp1Visibile
        Return CalibrationParams(e, m).Primo_Bp1_Visibile
    End Function

    Public Function GetFirstBp2Visible(e As Int32, m As Int32) As Int32 'PrimoBp2Visibile
        Return CalibrationParams(e, m).Primo_Bp2_Visibile
    End Function

    ''' <summary>
    ''' The clear happens with the selection-change event suppressed, so the status is updated a
    ''' single time afterwards instead of from inside the event.
    ''' </summary>
    Public Sub ClearCellSelection(e As Int32)   'ResetSelectedCoordinate

        CalibEditors(e).extern_inibisci_evento_modifica_selezione = True
        CalibEditors(e).Grid_Filter.ClearSelection()
        CalibEditors(e).extern_inibisci_evento_modifica_selezione = False
        CalibrationGrid.CalibrationGridCommands.UpdateSelectionStatus(e, CalibEditors(e))
    End Sub

    ''' <summary>
    ''' Switches editor e between array view (m True) and normal view. FixArrays can only be used
    ''' outside array view.
    ''' </summary>
    Public Sub SetArrayCalibrationView(e As Int32, m As Boolean)
        CalibEditors(e).FixArrays.Enabled = Not (m)
        ' When more than one editor is open, or DisplayMode is 1, exactly one panel of
        ' MainSplitContainer1 is shown: panel 2 for array view, panel 1 otherwise. The navigation
        ' pane cannot be collapsed in this case.
        If ((CalibrationEvents.AppState.OpenEditorCount() > 1) Or CalibrationEvents.AppState.DisplayMode = 1) Then
            If m Then
                CalibEditors(e).MainSplitContainer1.Panel1Collapsed = True
                CalibEditors(e).MainSplitContainer1.Panel2Collapsed = False
                CalibEditors(e).MainNavigationPane.CanCollapse = False
            Else
                CalibEditors(e).MainSplitContainer1.Panel1Collapsed = False
                CalibEditors(e).MainSplitContainer1.Panel2Collapsed = True
                CalibEditors(e).MainNavigationPane.CanCollapse = False
            End If
        Else
            CalibEditors(e).MainSplitContainer1.Panel1Collapsed = False
            ' In single-editor mode panel 1 is always shown. If panel 2 was collapsed, it is
            ' reopened and the splitter is restored from the stored percentage, which defaults to
            ' 50.
            If CalibEditors(e).MainSplitContainer1.Panel2Collapsed Then
                CalibEditors(e).MainSplitContainer1.Panel2Collapsed = False
                'ricarca il valore riferimento al termine della costruzione
                'dei componenti
                Dim sTemp As String
                sTemp = GeneralSettings.GetGeneralSetting("MainSplitContainer_SplitterPercentage", 50).settingValue
                ' The setting is a string converted implicitly to Int32, so a non-numeric stored
                ' value makes the conversion fail.
                Dim percentuale As Int32 = sTemp
                Dim width As Int32 = CalibEditors(e).MainSplitContainer1.Width
                ' "/" gives a Double, so the split is proportional. For example, width 800 at 50
                ' gives 400, and at 33 gives 264.
                CalibEditors(e).MainSplitContainer1.SplitterDistance = width * (percentuale / 100)

            End If
            CalibEditors(e).MainNavigationPane.CanCollapse = True
        End If

        CalibrationEvents.AppState.UpdateNavigationPane(e)

        CalibEditors(e).GroupBoxPrincipaleArrayCalibrazione.Visible = m
        CalibEditors(e).Refresh()
        ' Vettoreflag is stored after the form refresh but before the table refresh and the two
        ' visibility checks. Any of these that read GridStates therefore see the new mode.
        GridStates(e).Vettoreflag = m
        CalibrationIO.TableSession.RefreshTable(e)
        CalibEditors(e).VerificaVisiblityRicerca()


        CalibEditors(e).VerificaVisiblityModificaMenu()


    End Sub

    Public Function IsVectorFlagSet(e As Int32) As Boolean
        Return GridStates(e).Vettoreflag
    End Function

    Public Function Is3dViewVisible(e As Int32) As Boolean
        Return GridStates(e).Visualizzazione3d
    End Function

    ''' <summary>
    ''' Hides every data view: the main grid, the grid through SetGridVisible, and the grid/2D
    ''' split.
    ''' </summary>
    Public Sub HideDataViews(e As Int32)

        CalibEditors(e).Grid_Filter.Visible = False
        'le 2 opzioni sono indipendenti e ortogonali
        SetGridVisible(e, False)
        CalibEditors(e).SplitGridE2D.Visible = False
    End Sub

    ''' <summary>
    ''' Applies the grid, 2D and 3D visibility of object m to editor e. It changes panels only where
    ''' their state differs, and refreshes the form only if something changed.
    ''' </summary>
    Public Sub ApplyViewVisibility(e As Int32, m As Int32)


        Dim aggiornaGraphicView As Boolean = False

        Dim VisibleTab As Boolean
        Dim VisibleChart2D As Boolean
        Dim VisibleChart3d As Boolean


        'i booleani che definiscono le visibilità sono globali e 
        'e non specifiche per le singole Calibrazioni!
        'si deve, perciò, definire una corrispondenza tra i valori
        'dei booleani stessi e il tipo di VisibilitySet caricato
        'in modo da ottenere gli stessi risultati indipendentemente
        'dal valore assunto dagli stessi

        VisibleTab = CalibrationParams(e, m).GridIsVisible
        VisibleChart2D = CalibrationParams(e, m).TwoDChartIsVisible
        VisibleChart3d = CalibrationParams(e, m).ThreeDChartIsVisible

        ' If neither chart is visible and the grid is off too, the grid is forced on so that at
        ' least one view always shows. Only the local value changes, not GridIsVisible on the
        ' object.
        If Not VisibleChart2D And Not VisibleChart3d Then
            If Not VisibleTab Then
                VisibleTab = True
                aggiornaGraphicView = True
            End If
        End If

        CalibEditors(e).SplitGridE2D.Visible = True

        'il grid va in entrambi 
        'mentre il chart3d rimane nello stesso Split
        'in maniera indipendente da altri stati
        CalibEditors(e).SplitGridE2D.Panel1Collapsed = Not (VisibleTab)
        ' Both splits use the grid visibility for panel 1, so the grid shows with either chart.
        CalibEditors(e).SplitGridE3d.Panel1Collapsed = Not (VisibleTab)


        ' A Panel2Collapsed value equal to the wanted visibility means the panel is in the wrong
        ' state, for example collapsed while the chart should show. Only then is it toggled.
        If CalibEditors(e).SplitGridE2D.Panel2Collapsed = VisibleChart2D Then
            If VisibleChart2D Then
                Try
                    ' When opening the 2D panel, the splitter is put at half the height. An
                    ' exception here, such as an out-of-range distance on a very small control, is
                    ' only printed, and the panel is still opened.
                    CalibEditors(e).SplitGridE2D.SplitterDistance = CalibEditors(e).SplitGridE2D.Height / 2
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

            End If
            CalibEditors(e).SplitGridE2D.Panel2Collapsed = Not VisibleChart2D
            aggiornaGraphicView = True
        End If

        ' The 3D panel uses the same mismatch test but keeps its splitter. RegolaSplitteDistance3d
        ' adjusts it further down.
        If (CalibEditors(e).SplitGridE3d.Panel2Collapsed = VisibleChart3d) Then
            CalibEditors(e).SplitGridE3d.Panel2Collapsed = Not VisibleChart3d
            aggiornaGraphicView = True
        End If

        If (VisibleTab) Then
            ToolStripEnable(CalibEditors(e).ToolStripVettore.Items("BUTTON10"))
        Else
            ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON10"))
        End If

        If VisibleChart2D Then
            ' StripRC picks exactly one of BUTTON11, BUTTON12 and BUTTON13 to enable (1, 2 or 3).
            ' Any other value leaves all three disabled.
            If (CalibrationParams(e, m).StripRC = 1) Then
                ToolStripEnable(CalibEditors(e).ToolStripVettore.Items("BUTTON11"))
            Else
                ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON11"))
            End If

            If (CalibrationParams(e, m).StripRC = 2) Then
                ToolStripEnable(CalibEditors(e).ToolStripVettore.Items("BUTTON12"))
            Else
                ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON12"))
            End If

            If (CalibrationParams(e, m).StripRC = 3) Then
                ToolStripEnable(CalibEditors(e).ToolStripVettore.Items("BUTTON13"))
            Else
                ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON13"))
            End If

            ' The 1D/2D choice (BUTTON15) and BUTTON16 and BUTTON17 are shown only for
            ' two-dimensional objects. BUTTON15 is also enabled only when OneCurve is set.
            If (CalibrationParams(e, m).tipondim = 2) Then
                'se è 2dimensioni devo mostrare la selezione 1d.2d
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON15"), True)
                If CalibrationParams(e, m).OneCurve = True Then
                    ToolStripEnable(CalibEditors(e).MenuStrip2d.Items("BUTTON15"))
                Else
                    ToolStripDisable(CalibEditors(e).MenuStrip2d.Items("BUTTON15"))
                End If
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON16"), True)
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON17"), True)
            Else
                'se non è 2 dimensioni devo togliere la selezione 1d.2d
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON15"), False)
                ToolStripDisable(CalibEditors(e).MenuStrip2d.Items("BUTTON15"))
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON16"), False)
                CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON17"), False)
            End If


            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON18"), True)
            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON19"), True)

            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BUTTON32"), True)

            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BALH"), True)
            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).MenuStrip2d.Items("BALV"), True)

            ' The global ChartStripHorizontal flag sets the split orientation. The button for the
            ' current layout is disabled and the other one is enabled.
            If (ChartStripHorizontal) Then
                'Orizzontale
                ToolStripDisable(CalibEditors(e).MenuStrip2d.Items("BALH"))
                ToolStripEnable(CalibEditors(e).MenuStrip2d.Items("BALV"))
                CalibEditors(e).SplitGridE2D.Orientation = System.Windows.Forms.Orientation.Vertical
            Else
                ToolStripEnable(CalibEditors(e).MenuStrip2d.Items("BALH"))
                ToolStripDisable(CalibEditors(e).MenuStrip2d.Items("BALV"))
                CalibEditors(e).SplitGridE2D.Orientation = System.Windows.Forms.Orientation.Horizontal
            End If

            ChartViewService.ChartCursors.SetCursors(e)
        Else
            ' With the 2D chart hidden, all three strip buttons are disabled, whatever the StripRC
            ' value.
            ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON11"))
            ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON12"))
            ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON13"))
        End If
        If VisibleChart3d Then
            ToolStripEnable(CalibEditors(e).ToolStripVettore.Items("BUTTON14"))
            If Chart3dVertical Then
                CalibEditors(e).SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Vertical
            Else
                CalibEditors(e).SplitGridE3d.Orientation = System.Windows.Forms.Orientation.Horizontal
            End If
            CalibEditors(e).RegolaSplitteDistance3d()
            ' The 3D flag is written back to the object in both branches, so the object matches
            ' what was applied. The 3D view is then reloaded.
            CalibrationParams(e, m).ThreeDChartIsVisible = True
            Chart3D.GridRefresh.ReloadAndRefresh(e, True)

        Else
            CalibrationParams(e, m).ThreeDChartIsVisible = False
            ToolStripDisable(CalibEditors(e).ToolStripVettore.Items("BUTTON14"))
        End If


        'forzo la selezione delle tabelle
        SetGridVisible(e, VisibleTab)

        ' BUTTON10 is hidden when the grid is the only view shown.
        If VisibleTab And Not VisibleChart2D And Not VisibleChart3d Then
            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).ToolStripVettore.Items("BUTTON10"), False)
        Else
            CalibEditors(e).SetToolbarItemVisibility(CalibEditors(e).ToolStripVettore.Items("BUTTON10"), True)
        End If


        ' These flags are stored last, after any forcing of the grid. Is2dViewVisible and
        ' Is3dViewVisible return these values.
        GridStates(e).VisualizzazioneGrid = VisibleTab
        GridStates(e).Visualizzazione2d = VisibleChart2D
        GridStates(e).Visualizzazione3d = VisibleChart3d

        If aggiornaGraphicView Then CalibEditors(e).Refresh()

    End Sub
    Public Function Is2dViewVisible(e As Int32) As Boolean
        Return GridStates(e).Visualizzazione2d
    End Function
End Module
End Namespace
