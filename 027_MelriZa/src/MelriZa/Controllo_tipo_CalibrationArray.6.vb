' Partial UserControl code that shows an array of values in three kinds of view: a grid, a 2D
' chart drawn as a curve, histogram or multi-axis plot, and a 3D chart. It keeps the toolbar
' toggle buttons matched to the views that are showing. refreshdacentralina reloads values through
' PollingModule.LoadDeviceParameters and then brings back the views the toolbar still has
' selected, by calling the toggle methods. State is shared in two places: the CtrlWinClass found
' by CtrlWinKey holds the current TwoDChartType, and MelriZaCommonModule.FormStates(_currentIndex)
' holds per-form data such as reference channels and the last highlighted cell. Each toggle method
' looks up that CtrlWinClass first and returns without doing anything if the lookup throws.
Imports TalvaLor
Imports CalneZa.CommonModuleAC
Imports DorroLio
Imports CalneZa
Imports GallaNor.GridModule
Imports GallaNor.SharedModule
Imports MelriZaCommon
Imports MenuChecks
Imports ApplicationRuntime
Imports App.DeviceStatus

Namespace MelriZa
 Partial Public Class Controllo_tipo_CalibrationArray
    Inherits UserControl


#Region "declarations"

#End Region


#Region "m_dataGridProperty"

    Private m_MdgVettoreCorrente As TalvaLor.ContenutoArray

#End Region
    ''' <summary>
    ''' Reloads the named variable and re-applies the selected views. If the lookup fails, the sub
    ''' returns before erroreCaricamentoArray is assigned, so the caller's value is left unchanged.
    ''' Otherwise the flag is True when Ricaricami reports failure, and in that case views and
    ''' toolbar are not touched.
    ''' </summary>
    Public Sub refreshdacentralina(ByVal NomeVariabile As String, ByRef erroreCaricamentoArray As Boolean)
        Dim riga As Integer, colonna As Integer
        Dim mycentralina As CtrlWinClass

        GetCurrentCell(riga, colonna)
        Try
            ' Every later branch that reads TwoDChartType depends on this lookup having succeeded.
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' The highlighted cell is restored and IsPrinting cleared before the reload, so the header
        ' colours are reset against the old contents.
        PollingModule.LoadDeviceParameters(_currentIndex, NomeVariabile)
        IsPrinting = False
        ripristina_colore_ex_breakpoint_attivo_in_Grid()
        erroreCaricamentoArray = Not Ricaricami()
        If erroreCaricamentoArray = False Then
            ' BUTTON10 is the grid toggle, so the grid's visibility follows whether that button is
            ' selected.
            If DSCM_Module.isSel(ToolStripVettore.Items("BUTTON10")) Then
                Grid_New.Visible = True
            Else
                Grid_New.Visible = False
            End If

            ' BUTTON11, BUTTON12 and BUTTON13 select the curve, histogram and multi-axis plots. If
            ' any of them is selected but the chart is hidden, the mode stored in TwoDChartType is
            ' toggled again to show it. For example, PlotMultiAxis leads to ToggleThirdChartMode.
            If DSCM_Module.isSel(ToolStripVettore.Items("BUTTON11")) _
                Or DSCM_Module.isSel(ToolStripVettore.Items("BUTTON13")) _
                Or DSCM_Module.isSel(ToolStripVettore.Items("BUTTON12")) Then
                ' The toggle methods act on visibility, so they are called only while the chart is
                ' hidden; calling them on a visible chart would hide it.
                If Is2dChartVisible() = False Then
                    If mycentralina.TwoDChartType = ChartType.PlotCurve Then
                        ToggleFirstChartMode()
                    ElseIf mycentralina.TwoDChartType = ChartType.PlotMultiAxis Then
                        ToggleThirdChartMode()
                    ElseIf mycentralina.TwoDChartType = ChartType.PlotIstogram Then
                        ToggleSecondChartMode()
                    End If
                    configura_strip(False)
                Else
                    configura_strip(False)
                End If

            ElseIf DSCM_Module.isSel(ToolStripVettore.Items("BUTTON14")) Then
                ' BUTTON14 is the 3D toggle. The 3D chart is shown first if it is hidden, and is
                ' redrawn in both cases so it picks up the reloaded values.
                If GetVisualizzazione3d() = False Then
                    Toggle3dVisualization()
                    Chart3D_aggiorna_grafico3d(True)
                Else
                    Chart3D_aggiorna_grafico3d(True)
                End If

            End If


            ' Recomputes the edit buttons and header colour, since the reload may have changed
            ' whether the array differs from the device.
            UpdateToolbarState()

        End If

    End Sub

    ''' <summary>
    ''' Shows or hides the curve plot. Unlike the histogram and multi-axis toggles, it switches
    ''' purely on chart visibility and ignores the current type. So if the histogram is showing with
    ''' the grid visible, this call hides the chart and leaves TwoDChartType at NoPlot.
    ''' </summary>
    Private Sub ToggleFirstChartMode()
        Dim mycentralina As CtrlWinClass

        Try
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' The chart cannot be hidden while it is the only view showing. In that case BUTTON11 is
        ' re-selected and nothing else changes.
        If Is2dChartVisible() Then
            If Not IsGridVisible() Then
                DSCM_Module.sel01(ToolStripVettore.Items("BUTTON11"))
                Exit Sub
            End If
        Else
            ' A hidden chart is shown only if verifica_grafico_possibile allows it; otherwise the
            ' button is released.
            If verifica_grafico_possibile() = False Then
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
                Exit Sub
            End If
        End If
        ' The type is set before the branch, so the show path keeps PlotCurve while the hide path
        ' overwrites it with NoPlot.
        mycentralina.TwoDChartType = ChartType.PlotCurve
        ' The reference channel used for the curve is a clone of ReferenceChannel_BP1, taken only
        ' when that channel exists.
        If (MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannel_BP1 IsNot Nothing) Then
            MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph = New OnTheFlyChannel(Global.AppContext.AppContext.Devices(0).ECTCommObj)
            MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph =
                MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannel_BP1.Clone
        End If

        ' BUTTON12 and BUTTON13 are released so that exactly one 2D mode button stays selected
        ' while the curve is shown.
        If Not Is2dChartVisible() Then
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON11"))
            Set2dChartVisible(True)
            configura_strip(False)
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), True)
        Else
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
            Set2dChartVisible(False)
            mycentralina.TwoDChartType = ChartType.NoPlot
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), False)
        End If


        ' Runs the left-click handling once the chart is shown, so it reacts as if the grid had
        ' been clicked.
        If Is2dChartVisible() Then
            HandleMouseClick(System.Windows.Forms.MouseButtons.Left)
        End If

    End Sub


    ''' <summary>
    ''' Shows the histogram, switches to it from another 2D type, or hides it if it is already
    ''' showing. Example: the curve is visible with the grid showing. Nothing in the first block
    ''' applies, TwoDChartType differs from PlotIstogram, so the chart stays visible and only its
    ''' type and buttons change.
    ''' </summary>
    Private Sub ToggleSecondChartMode()
        Dim mycentralina As CtrlWinClass

        Try
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' With the grid hidden, the chart may only be switched away from the multi-axis plot,
        ' which is hidden here so the show path below draws it again as a histogram. Any other
        ' type keeps BUTTON12 selected and returns.
        If Is2dChartVisible() Then
            If Not IsGridVisible() Then
                If mycentralina.TwoDChartType = ChartType.PlotMultiAxis Then
                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                    Set2dChartVisible(False)
                Else
                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON12"))
                    Exit Sub
                End If
            Else
                If mycentralina.TwoDChartType = ChartType.PlotMultiAxis Then
                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                    Set2dChartVisible(False)
                End If
            End If
        Else
            If verifica_grafico_possibile() = False Then
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                Exit Sub
            End If
        End If
        ' The 2D and 3D charts are never shown together, so the 3D button and chart are turned off
        ' before a 2D plot is shown.
        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14")) 'no 3d

        Set3dChartVisible(False)

        ' Show or switch when the chart is hidden or of another type; hide only when the histogram
        ' itself is showing.
        If Not Is2dChartVisible() Or mycentralina.TwoDChartType <> ChartType.PlotIstogram Then
            mycentralina.TwoDChartType = ChartType.PlotIstogram


            ' The histogram and multi-axis paths copy a reference channel only when VirtualBP is
            ' False, whereas the curve path checks whether ReferenceChannel_BP1 exists.
            If MelriZaCommonModule.FormStates(_currentIndex).VirtualBP = False Then
                MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph = New OnTheFlyChannel(Global.AppContext.AppContext.Devices(0).ECTCommObj)
                MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph =
                    MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannel_BP1.Clone
            End If
            Set2dChartVisible(True)
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON12"))

            ' BUTTON15 to BUTTON19 and BUTTON32 in the 2D menu are shown only with the histogram
            ' or multi-axis plot; the curve path leaves them as they are.
            MenuStrip2d.Items("BUTTON15").Visible = True
            configura_strip(False)
            MenuStrip2d.Items("BUTTON16").Visible = True
            MenuStrip2d.Items("BUTTON17").Visible = True
            MenuStrip2d.Items("BUTTON18").Visible = True
            MenuStrip2d.Items("BUTTON19").Visible = True
            MenuStrip2d.Items("BUTTON32").Visible = True
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), True)
        Else
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
            Set2dChartVisible(False)
            MenuStrip2d.Items("BUTTON15").Visible = False
            MenuStrip2d.Items("BUTTON16").Visible = False
            MenuStrip2d.Items("BUTTON17").Visible = False
            MenuStrip2d.Items("BUTTON18").Visible = False
            MenuStrip2d.Items("BUTTON19").Visible = False
            MenuStrip2d.Items("BUTTON32").Visible = False
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), False)
            mycentralina.TwoDChartType = ChartType.NoPlot
        End If

        If Is2dChartVisible() Then
            HandleMouseClick(System.Windows.Forms.MouseButtons.Left)
        End If

    End Sub
    ''' <summary>
    ''' Mirrors ToggleSecondChartMode for the multi-axis plot, taking its reference channel from
    ''' ReferenceChannel_BP2 instead of ReferenceChannel_BP1.
    ''' </summary>
    Private Sub ToggleThirdChartMode()
        Dim mycentralina As CtrlWinClass

        Try
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        ' With the grid hidden, only a histogram may be replaced here; any other type keeps
        ' BUTTON13 selected and returns.
        If Is2dChartVisible() Then
            If Not IsGridVisible() Then
                If mycentralina.TwoDChartType = ChartType.PlotIstogram Then
                    DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                    Set2dChartVisible(False)
                Else
                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON13"))
                    Exit Sub
                End If
            Else
                If mycentralina.TwoDChartType = ChartType.PlotIstogram Then
                    DSCM_Module.sel01(ToolStripVettore.Items("BUTTON12"))
                    Set2dChartVisible(False)
                End If
            End If
        Else
            If verifica_grafico_possibile() = False Then
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                Exit Sub
            End If
        End If
        DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14")) 'no 3d
        Set3dChartVisible(False)

        ' Switches to the multi-axis plot unless it is already showing, in which case the chart is
        ' hidden and the type reset to NoPlot.
        If Not Is2dChartVisible() Or mycentralina.TwoDChartType <> ChartType.PlotMultiAxis Then
            mycentralina.TwoDChartType = ChartType.PlotMultiAxis
            If MelriZaCommonModule.FormStates(_currentIndex).VirtualBP = False Then
                MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph = New OnTheFlyChannel(Global.AppContext.AppContext.Devices(0).ECTCommObj)
                MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannelGraph =
                    MelriZaCommonModule.FormStates(_currentIndex).ReferenceChannel_BP2.Clone
            End If
            Set2dChartVisible(True)
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON13"))
            MenuStrip2d.Items("BUTTON15").Visible = True
            configura_strip(False)
            MenuStrip2d.Items("BUTTON16").Visible = True
            MenuStrip2d.Items("BUTTON17").Visible = True
            MenuStrip2d.Items("BUTTON18").Visible = True
            MenuStrip2d.Items("BUTTON19").Visible = True
            MenuStrip2d.Items("BUTTON32").Visible = True
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), True)
        Else
            DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
            Set2dChartVisible(False)
            MenuStrip2d.Items("BUTTON15").Visible = False
            MenuStrip2d.Items("BUTTON16").Visible = False
            MenuStrip2d.Items("BUTTON17").Visible = False
            MenuStrip2d.Items("BUTTON18").Visible = False
            MenuStrip2d.Items("BUTTON19").Visible = False
            MenuStrip2d.Items("BUTTON32").Visible = False
            SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), False)
            mycentralina.TwoDChartType = ChartType.NoPlot
        End If
        If Is2dChartVisible() Then
            HandleMouseClick(System.Windows.Forms.MouseButtons.Left)
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides the 3D chart. It refuses to hide it when it is the only view, and refuses to
    ''' show it unless the array has more than one row and column.
    ''' </summary>
    Private Sub Toggle3dVisualization()
        Dim mycentralina As CtrlWinClass

        Try
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try

        If GetVisualizzazione3d() Then
            ' BUTTON10 is hidden together with the 3D chart here; the show path below makes it
            ' visible again.
            If IsGridVisible() = False And Is2dChartVisible() = False Then
                DSCM_Module.sel01(ToolStripVettore.Items("BUTTON14"))
            Else
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14"))
                Set3dChartVisible(False)
                SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), False)
            End If
        Else
            If HasMultipleRowsAndColumns() = False Then
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON14"))
            Else
                ' With AxisRight set, the split is Vertical, which places grid and 3D chart side
                ' by side; otherwise they are stacked.
                If Global.AppContext.AppContext.AxisRight = True Then
                    SplitGridE3d.Orientation = Orientation.Vertical
                Else
                    SplitGridE3d.Orientation = Orientation.Horizontal
                End If

                ' The splitter is centred after the orientation changes, because the old distance
                ' was measured along the other axis.
                RegolaSplitteDistance3d()

                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON11"))
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON12"))
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON13"))
                DSCM_Module.sel01(ToolStripVettore.Items("BUTTON14"))
                MenuStrip2d.Items("BUTTON15").Visible = False
                MenuStrip2d.Items("BUTTON16").Visible = False
                MenuStrip2d.Items("BUTTON17").Visible = False
                MenuStrip2d.Items("BUTTON18").Visible = False
                MenuStrip2d.Items("BUTTON19").Visible = False
                MenuStrip2d.Items("BUTTON32").Visible = False
                SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON10"), True)
                Set2dChartVisible(False)
                ' The 2D chart is hidden first and TwoDChartType set to NoPlot, so a later refresh
                ' does not restore a 2D mode over the 3D view.
                Set3dChartVisible(True)
                RefreshChartOnEvent(_currentIndex)
                mycentralina.TwoDChartType = ChartType.NoPlot
            End If
        End If
    End Sub

    ''' <summary>
    ''' Centres the grid/3D splitter along the axis chosen by AxisRight. For example, a width of 801
    ''' gives 400.5, and CInt rounds it to the even value 400.
    ''' </summary>
    Public Sub RegolaSplitteDistance3d()

        If Global.AppContext.AppContext.AxisRight Then 'verticale
            Try
                ' Setting SplitterDistance throws when the value breaks the panels' size limits,
                ' for example on a control not yet laid out. The error is logged and the previous
                ' distance is kept.
                SplitGridE3d.SplitterDistance = CInt(SplitGridE3d.Width / 2)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        Else
            Try
                SplitGridE3d.SplitterDistance = CInt(SplitGridE3d.Height / 2)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Toggles the grid. When the grid is the only view showing it cannot be hidden: BUTTON10 is
    ''' re-selected and GridIsVisible confirmed instead.
    ''' </summary>
    Private Sub UpdateGridVisibility()

        Dim mycentralina As CtrlWinClass

        Try
            mycentralina = CalibrationTools.FindControlByKey(CtrlWinKey, False)
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        If IsGridVisible() And Is2dChartVisible() = False And GetVisualizzazione3d() = False Then
            DSCM_Module.sel01(ToolStripVettore.Items("BUTTON10"))
            mycentralina.GridIsVisible = True
        Else
            If IsGridVisible() Then
                DSCM_Module.desel01(ToolStripVettore.Items("BUTTON10"))

                ' The highlighted cell must be restored while the grid is still visible, because
                ' ripristina_colore_ex_breakpoint_attivo_in_Grid does nothing on a hidden grid.
                ripristina_colore_ex_breakpoint_attivo_in_Grid()

                ' Zero marks "no highlighted cell", so the restore step skips it until a new cell
                ' is stored.
                MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato = 0
                MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato = 0

                SetGridVisible(False)
            Else
                ' MandatoryGridRefresh asks for a full redraw, since the grid may hold stale
                ' values from while it was hidden.
                DSCM_Module.sel01(ToolStripVettore.Items("BUTTON10"))
                SetGridVisible(True)
                MelriZaCommonModule.FormStates(_currentIndex).MandatoryGridRefresh = True
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs the BUTTON09 action as the F8 shortcut, then recomputes the toolbar so the button
    ''' states reflect its outcome.
    ''' </summary>
    Public Sub ApplyF8Logic()
        HandleToolbarButton("BUTTON09")
        UpdateToolbarState()
    End Sub
#Region "  modifiche dei valori - m_dataGridProperty"

    ''' <summary>
    ''' Sets visibility, enablement and header colour for the edit buttons. Visibility depends on
    ''' the array being editable and the mode Connected; enablement also depends on whether
    ''' vettore_immutato reports no pending changes.
    ''' </summary>
    Private Sub UpdateToolbarState()

        Dim partialModify As Boolean
        Dim rangeModify As Boolean
        partialModify = False

        ' Editing is possible only when the form is neither read-only nor frozen and the
        ' calibration mode is Connected; the same test drives BUTTON09.
        rangeModify = MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag = False And
                      MelriZaCommonModule.FormStates(_currentIndex).Frozen = False And
                      MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected

        SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON08"), rangeModify)

        SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON09"),
                                    MelriZaCommonModule.FormStates(_currentIndex).Base.ReadOnlyFlag = False And
                                    MelriZaCommonModule.FormStates(_currentIndex).Frozen = False And
                                    MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected)

        ' With no pending changes, both edit buttons stay visible but disabled, and the corner
        ' colour slot returns to COLORE_VALORI.
        If vettore_immutato() Then
            ' Slot (0, 0, 0) of Vettore_colori holds the colour of the grid's corner header cell.
            ' partialModify is set only when that colour actually changes, so the header is
            ' repainted only on a transition.
            If VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0) <> ECTConst.COLORE_VALORI Then
                VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0) = ECTConst.COLORE_VALORI
                partialModify = True

            End If
            SetToolbarItemEnable(Me.ToolStripVettore.Items("BUTTON08"), False)
            SetToolbarItemEnable(Me.ToolStripVettore.Items("BUTTON09"), False)
        Else
            If VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0) <> ECTConst.COLORE_MODIFICHE_G Then
                VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0) = ECTConst.COLORE_MODIFICHE_G
                partialModify = True
            End If
            ' With changes pending, the buttons are enabled only while Connected, even though
            ' their visibility was already set by the same condition above.
            SetToolbarItemEnable(Me.ToolStripVettore.Items("BUTTON08"), MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected)
            SetToolbarItemEnable(Me.ToolStripVettore.Items("BUTTON09"), MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected)

        End If

        ' BUTTON24's visibility is read here before it is recomputed below, so this term uses its
        ' previous state.
        ToolStripVettore.Items("SEPARATOREMODIFICHE").Visible _
         = GetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON08")) _
         Or GetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON09")) _
         Or GetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON23")) _
         Or GetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON24"))

        ' BUTTON24 is shown and enabled only while the mouse is captured in Connected mode.
        SetToolbarItemVisibility(Me.ToolStripVettore.Items("BUTTON24"),
                                  IsMouseCaptured _
                                  And MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected)
        SetToolbarItemEnable(Me.ToolStripVettore.Items("BUTTON24"),
                                IsMouseCaptured _
                                And MelriZaCommonModule.CalibrationArrayMode = OperationMode.Connected)


        ' The corner header is repainted only when the colour slot changed in one of the branches
        ' above.
        If partialModify Then
            SetHeaderBackColor(Grid_New, 0, 0, VETTORE_VISUALIZZATO.Vettore_colori(0, 0, 0))
        End If


    End Sub
#End Region
    ''' <summary>
    ''' Undoes the highlight on the last found cell. Lastr_trovato and Lastc_trovato are 1-based,
    ''' and any value outside 1 to the grid's row or column count, including the reset value 0,
    ''' leaves the grid untouched.
    ''' </summary>
    Public Sub ripristina_colore_ex_breakpoint_attivo_in_Grid()
        If IsGridVisible() Then
            If (MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato > 0 And MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato <= GetRowCount() _
             And (MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato > 0 And MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato <= GetColumnCount())) Then

                ' QBColor(0) gives black text, and the back colour is read from the stored colour
                ' for that row and column in the first plane of Vettore_colori.
                SetHeaderForeColor(Grid_New, MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato, MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato, FormAndControlModule.GetNETColorFromInt(QBColor(0)))
                SetHeaderBackColor(Grid_New, MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato, MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato, VETTORE_VISUALIZZATO.Vettore_colori(0,
                                     MelriZaCommonModule.FormStates(_currentIndex).Lastr_trovato, MelriZaCommonModule.FormStates(_currentIndex).Lastc_trovato))
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns True only if the given 1-based row is fully drawn in the grid. riga must lie between
    ''' 1 and RowCount, because Rows(riga - 1) is indexed before the RowCount test.
    ''' </summary>
    Public Function GetGridRowIsDisplayed(ByVal riga As Integer) As Boolean
        Dim myIsRoiwDisplayed As Boolean
        myIsRoiwDisplayed = Grid_New.Rows(riga - 1).Displayed
        If myIsRoiwDisplayed = False Then
            Return False
        End If
        'anche se in x è ancora visibile sp potrebbe essere coperta da spalla grafict a destra o in basso
        ' --> Grid_New.Rows(riga - 1).Displayed = true non basta
        ' verifico che in corrispondenza della colonna zero nbon ci sia solo il bordo
        If Grid_New.RowCount >= riga Then
            Dim rect1 As Rectangle
            ' With cutOverflow set to True the rectangle is cropped to the visible area, so it
            ' equals the uncropped one only when the cell is not partly covered. For example, a
            ' 20-pixel row with 8 pixels cut off gives heights 12 and 20, and the function returns
            ' False.
            rect1 = Grid_New.GetCellDisplayRectangle(Grid_New.FirstDisplayedScrollingColumnIndex, riga - 1, True)
            Dim rect2 As Rectangle
            rect2 = Grid_New.GetCellDisplayRectangle(Grid_New.FirstDisplayedScrollingColumnIndex, riga - 1, False)
            'il cursore visualizzato nbon nella grid con il suo bordo ma in realtà non è visibile perch9 coperto
            Return (rect1 = rect2)
        Else
            Return False
        End If
    End Function

End Class
End Namespace
