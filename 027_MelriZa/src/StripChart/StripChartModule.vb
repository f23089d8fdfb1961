' Drives a live strip-chart view for one display window: it collects the window's updatable
' controls of type 2 and 11, gives each a line series, a right and a left custom vertical axis and
' a legend entry, and on each AppendDataPoints call adds one sample per channel while trimming
' points older than the configured interval. EnterDisplayMode switches the window into the strip
' chart sub-mode, attaches the toolbar handlers and starts a snapshot log, and ExitStripChartMode
' undoes those steps. Position k of _series, of the chart's series and of the legend items all
' belong to _channelIds(k + 1), so BuildChannelList, CreateSeries and FillLegend must work from
' the same list. Snapshot mode freezes the data, adds a red cursor line on the X axis and enables
' zoom and point selection by mouse and keyboard. A one-second timer keeps the chart padding
' matched to the legend's size.
Imports System.IO
Imports Nevron.Chart
Imports Nevron.Chart.WinForm
Imports Nevron.GraphicsCore
Imports DevComponents.DotNetBar
Imports TalvaLor
Imports CalneZa.StringModule
Imports CalneZa.MathModule
Imports CalneZa.FontModule
Imports CalneZa.FormAndControlModule
Imports CalneZa.EvneZa
Imports CalneZa.CommonModuleAC
Imports MelriZaCommon
Imports App.DeviceStatus
Imports StripChartRefresh


Namespace StripChart
    ''' <summary>
    ''' Holds only the StripChartController class; the module declares no members of its own.
    ''' </summary>
    Module StripChartModule

#Region " ChartForm "

        ''' <summary>
        ''' One instance per display window, built with its DisplayController. Most of its state
        ''' lives outside the class, in MelriZaCommonModule.FormStates, ControlCache and
        ''' ItemControllers at _windowIndex, so the same settings (interval, track mode, legend dock
        ''' side) survive when the chart is torn down and rebuilt.
        ''' </summary>
        Public Class StripChartController

            ''' <summary>
            ''' Added to the owner's ContentPanel by CreateChart. In snapshot mode its Tag holds the
            ''' current zoom width in seconds, which ZoomIn and ZoomOut read and update.
            ''' </summary>
            Public ChartControl As NChartControl

            ''' <summary>
            ''' Set to the current time at the end of every AppendDataPoints pass that reaches the
            ''' drawing stage.
            ''' </summary>
            Private _lastUpdate As Date = Nothing
            ''' <summary>
            ''' Fill dock panel that hosts _legend. CreateLegendPanel creates it, and
            ''' UpdateLegendPadding recalculates its layout after the padding changes.
            ''' </summary>
            Private _legendPanel As NDockPanel
            Private _chart As NCartesianChart
            Private _legend As NLegend
            Public ChartCount As Integer = 1
            ''' <summary>
            ''' Index into series 0's points of the point under the snapshot cursor. SelectPointAt
            ''' sets it, and the Left and Right keys move it one step at a time.
            ''' </summary>
            Private _selectedPointIndex As Integer
            ''' <summary>
            ''' True while the chart is paused. AppendDataPoints does nothing, the Show*TrackChart
            ''' methods keep the existing series, and zoom, arrow keys and left clicks act on the
            ''' cursor.
            ''' </summary>
            Private _snapshotMode As Boolean
            ''' <summary>
            ''' Gate for AppendDataPoints. Set after a successful EnterDisplayMode and after a
            ''' track-mode switch, and cleared first thing in ExitStripChartMode.
            ''' </summary>
            Private _stripChartActive As Boolean
            ''' <summary>
            ''' WinForms timer created and started in CreateChart. It ticks once per second into
            ''' OnRefreshTimerTick until DisposeRefreshTimer stops it.
            ''' </summary>
            Private _refreshTimer As System.Windows.Forms.Timer

            ''' <summary>
            ''' Per-channel pair of Short bounds. The constructor allocates thirteen of them
            ''' (indices 0 to 12).
            ''' </summary>
            Private Structure ChannelBounds
                Dim Low As Short
                Dim High As Short
            End Structure


            ''' <summary>
            ''' Element k holds the series and axes for _channelIds(k + 1). CreateSeries rebuilds
            ''' it, and ClearSeries empties it together with the chart's series.
            ''' </summary>
            Private _series As New List(Of ChannelSeries)

            ''' <summary>
            ''' Groups one channel's line with its two custom axes. The line is plotted against
            ''' RightAxis only; LeftAxis gets the same range and colour in LayoutTracks, so it
            ''' mirrors the scale on the other side.
            ''' </summary>
            Private Class ChannelSeries
                Public Series As New NLineSeries
                Public RightAxis As NAxis
                Public LeftAxis As NAxis
            End Class
            ''' <summary>
            ''' Initial capacity given to both the Values and XValues lists of every line series
            ''' built by CreateLineSeries.
            ''' </summary>
            Private _seriesCapacity As Integer = 6500
            ''' <summary>
            ''' TickCount of the last accepted snapshot click. OnSnapshotClick ignores clicks that
            ''' arrive within 300 ms of it.
            ''' </summary>
            Private _lastSnapshotTick As Long

            ''' <summary>
            ''' One-based list of the displayed control IDs, in write order. Index 0 is never
            ''' filled, and every loop in the class runs from 1 to UBound. The constructor sizes it
            ''' to a single element, so those loops do nothing until BuildChannelList runs.
            ''' </summary>
            Public _channelIds() As Integer
            Private _channelBounds() As ChannelBounds
            ''' <summary>
            ''' Display controller this chart belongs to. It supplies ContentPanel with the toolbar,
            ''' ChildForm, the Log object and the controls hidden while the chart is shown.
            ''' </summary>
            Private _owner As DisplayEditor.DisplayController

            ''' <summary>
            ''' Taken from the owner's FormIndex. It selects this window's entries in FormStates,
            ''' ControlCache and ItemControllers and is passed to every FindControlById call.
            ''' </summary>
            Private _windowIndex As Integer

            '-------------------------------------------------------------------------------
            '   Builds the list of displayed channel ids, sorted by log/chart write order
            '-------------------------------------------------------------------------------

            Public Sub BuildChannelList()

                ' Starts as an empty array (upper bound -1) and grows by one slot per qualifying
                ' control. Each entry joins the control's write order and its ID, each passed
                ' through StriZeri with width 4. The Mid(…, 5, 4) read further down relies on the
                ' order part taking exactly four characters.
                Dim ListaTabAdr(-1) As String

                ' The ListBox is never placed on a form; with Sorted set it serves only as a
                ' string sorter. Because both parts of each key have a fixed width, a text sort
                ' orders the keys by write order first and by ID second.
                Dim sortedList As New ListBox

                Dim I As Integer

                For Each ctrlWin As CtrlWinClass In MelriZaCommonModule.ControlCache(_windowIndex).Values

                    With ctrlWin

                        ' Only updatable controls of type 2 or 11 take part, the same rule
                        ' EnterDisplayMode uses to count channels.
                        If .CtrlAggiornabile = True Then

                            Select Case .tipo

                                Case 2, 11

                                    ' ReDim Preserve grows the array by one. Its old Length is
                                    ' then the index of the new last slot, which the next line
                                    ' fills.
                                    ReDim Preserve ListaTabAdr(ListaTabAdr.Length)

                                    ListaTabAdr(ListaTabAdr.Length - 1) = StriZeri(.OrdineScritturaPerLogStoreEChart, 4) + StriZeri(.ID, 4)

                                    I = I + 1

                            End Select
                        End If

                    End With

                Next

                ' Sorted is set before any item is added, so each Add inserts in order.
                sortedList.Sorted = True

                For I = 0 To UBound(ListaTabAdr)
                    sortedList.Items.Add(ListaTabAdr(I))
                Next
                ' Copies the keys back in sorted order so that slot i holds the i-th channel to
                ' display.
                For I = 0 To UBound(ListaTabAdr)
                    ListaTabAdr(I) = sortedList.Items(I).ToString
                Next

                ' The array gets Length + 1 elements so that indices 1 to Length hold the IDs.
                ' With no qualifying control, ReDim(0) leaves UBound at 0 and every channel loop
                ' is skipped.
                ReDim _channelIds(ListaTabAdr.Length)
                For I = 1 To ListaTabAdr.Length

                    Dim num As Integer
                    ' Characters 5 to 8 are the ID part of the key. Val and CInt turn that text
                    ' back into the control ID.
                    num = CInt(Val(Mid(ListaTabAdr(I - 1), 5, 4)))

                    _channelIds(I) = num

                Next

            End Sub

            ''' <summary>
            ''' Assigns colours only when no channel has a GraphColor yet. A single nonzero colour
            ''' anywhere stops the scan, and then every existing colour is left as it is.
            ''' </summary>
            Private Sub AssignDefaultColors()

                '--------------------------------------------------------
                'verifica se ha provveduto all'assegnamento
                '--------------------------------------------------------
                Dim ContatoreError As Boolean = False
                Dim found As Boolean

                For I As Integer = 1 To UBound(_channelIds)

                    Dim controlId As Integer = _channelIds(I)

                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    ' The first channel with a nonzero colour ends the scan, so default colours
                    ' are handed out all-or-nothing.
                    If ctrlWin.GraphColor <> 0 Then
                        ContatoreError = True
                        Exit For
                    End If
                Next

                'assegna colori di default
                If ContatoreError = False Then
                    For I As Integer = 1 To UBound(_channelIds)
                        Dim controlId As Integer = _channelIds(I)
                        With CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)
                            ' The colour number comes from NumeroDaAaB(8, 14, 7 + I). A result of
                            ' 8 is replaced by 0 before QBColor, the VB function that turns the
                            ' classic colour numbers 0 to 15 into RGB values.
                            Dim colorIndex As Integer = NumeroDaAaB(8, 14, 7 + I)
                            If colorIndex = 8 Then colorIndex = 0
                            .GraphColor = QBColor(colorIndex)
                        End With
                    Next
                End If

            End Sub

            '---------------------------------------------------------------------------
            '   Leaves strip chart mode and restores the display layout
            '---------------------------------------------------------------------------

            Private Sub ExitStripChartMode(Optional ByVal forceExit As Boolean = False)

                ' Cleared first so that AppendDataPoints stops writing to the series while the
                ' layout is being taken apart.
                _stripChartActive = False
                ' With a child form, its minimum size drops back to 250 by 200 from the 350 by 350
                ' set on entry. Without one, the VScrollBarO control hidden by EnterDisplayMode is
                ' shown again.
                If _owner.ChildForm IsNot Nothing Then

                    Dim imposedSize As Size
                    imposedSize.Width = 250
                    imposedSize.Height = 200
                    If ActiveWindowProvider.IsMetroStyle = False Then
                        DirectCast(_owner.ChildForm, MelriZa.ChildForm_NATIVE).MinimumSize = imposedSize
                    Else
                        DirectCast(_owner.ChildForm, MelriZa.ChildForm_METRO).MinimumSize = imposedSize
                    End If

                Else
                    _owner.ContentPanel.Controls("VScrollBarO").Visible = True
                End If

                ' Detaches exactly the handlers EnterDisplayMode attached. Without this,
                ' re-entering strip chart mode would add a second copy of each, and every click
                ' would run its handler twice.
                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Click, AddressOf OnPropertiesClick

                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Click, AddressOf OnSingleMultipleClick

                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Click, AddressOf OnIntervalClick

                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Click, AddressOf OnPauseClick

                RemoveHandler _owner.ContentPanel.LegendDockModeTop.Click, AddressOf OnLegendTopClick
                RemoveHandler _owner.ContentPanel.LegendDockModeRight.Click, AddressOf OnLegendRightClick
                RemoveHandler _owner.ContentPanel.LegendDockModeBottom.Click, AddressOf OnLegendBottomClick
                RemoveHandler _owner.ContentPanel.LegendDockModeLeft.Click, AddressOf OnLegendLeftClick

                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Click, AddressOf OnExitClick
                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Click, AddressOf OnZoomInClick
                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Click, AddressOf OnZoomOutClick

                RemoveHandler _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Click, AddressOf OnSnapshotClick
                RemoveHandler _owner.ContentPanel.RollToolBar_R.Click, AddressOf OnToolBarClick
                RemoveHandler _owner.ContentPanel.RollToolBar_R.MouseDown, AddressOf OnToolBarMouseDown

                ' The full teardown runs when forceExit is set or the window is still in the strip
                ' chart sub-mode; otherwise only the size, scrollbar and handlers are reset. VB's
                ' Or evaluates both sides.
                If forceExit Or MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then

                    _owner.ContentPanel.RollToolBar_R.Enabled = False
                    _owner.ContentPanel.RollToolBar_R.Visible = False
                    ChartControl.Visible = False

                    ' The sub-mode is set back to plain display before logging stops. After this,
                    ' ResizeChart and UpdateLegendPadding return at once.
                    MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                    'disattiva log
                    StopLogging()

                    ' If the chart was paused, the snapshot-mode toolbar is restored and the
                    ' cursor removed, so the next entry starts live with the normal buttons.
                    If _snapshotMode = True Then

                        _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
                        _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False

                        ClearCursorLines()

                        _snapshotMode = False
                        _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True

                        _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True
                        _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True
                        _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True

                        _owner.ContentPanel.RollToolBar_R.RecalcLayout()
                        _owner.ContentPanel.RollToolBar_R.Refresh()

                    End If

                    ' Hides the gallery tab, returns the toolbar to the 28-pixel height it had
                    ' before entry (entry sets 35), and empties the snapshot gallery.
                    _owner.ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = False
                    _owner.ContentPanel.RollToolBar_R.Height = 28
                    _owner.ContentPanel.SnapshotsGalleryContainer.SubItems.Clear()

                    _owner.UpdateBackground()

                    _owner.RefreshLayout(True, True)

                    ' Marks the item controller as modified so the changed display mode counts as
                    ' a change to the window.
                    MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

                    MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                End If

            End Sub


            '---------------------------------------------------------------------------
            '   Keeps the chart padding in step with the legend size
            '---------------------------------------------------------------------------

            Public Sub UpdateLegendPadding()

                ' Runs only in the strip chart sub-mode. It is called from the chart's Layout
                ' event, the one-second timer, the legend dock handlers and CreateLegendPanel, so
                ' it must stay cheap when nothing has changed.
                If (MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART) Then

                    Dim AltezzaLegenda As Integer = 0
                    Dim LarghezzaLegenda As Integer = 0

                    ' The chart's padding on the legend's dock side is set to the legend's pixel
                    ' size, and the other three sides to zero percent, so the plot leaves room for
                    ' the legend. For example, a legend docked on top with a height of 42 gives
                    ' Padding.Top = 42. The value is written only when it differs, so timer ticks
                    ' with an unchanged legend do no layout work.
                    If IsNothing(_legend) = False Then
                        If _legend.Visible = True Then

                            If _legend.DockMode = PanelDockMode.Top Then
                                AltezzaLegenda = CInt(_legend.Bounds.Height)

                                If _chart.Padding.Top.Value <> AltezzaLegenda Then

                                    _chart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(AltezzaLegenda), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage))

                                    ' Legend, chart and legend panel are recalculated against the
                                    ' view context, then the whole control, so the new padding
                                    ' shows on the same repaint.
                                    _legend.RecalcLayout(ChartControl.View.Context)
                                    _chart.RecalcLayout(ChartControl.View.Context)
                                    _legendPanel.RecalcLayout(ChartControl.View.Context)

                                    ChartControl.RecalcLayout()
                                    ChartControl.Refresh()
                                End If

                            ElseIf _legend.DockMode = PanelDockMode.Right Then
                                ' Same as the top case, but the legend's width is reserved on the
                                ' right.
                                LarghezzaLegenda = CInt(_legend.Bounds.Width)

                                If _chart.Padding.Right.Value <> LarghezzaLegenda Then

                                    _chart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(LarghezzaLegenda), New NLength(0, NRelativeUnit.ParentPercentage))
                                    _legend.RecalcLayout(ChartControl.View.Context)
                                    _chart.RecalcLayout(ChartControl.View.Context)
                                    _legendPanel.RecalcLayout(ChartControl.View.Context)
                                    ChartControl.RecalcLayout()
                                    ChartControl.Refresh()

                                End If
                            ElseIf _legend.DockMode = PanelDockMode.Bottom Then
                                ' Same as the top case, but the legend's height is reserved at the
                                ' bottom.
                                AltezzaLegenda = CInt(_legend.Bounds.Height)
                                If _chart.Padding.Bottom.Value <> AltezzaLegenda Then
                                    _chart.Padding = New NMarginsL(New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(AltezzaLegenda))

                                    _legend.RecalcLayout(ChartControl.View.Context)
                                    _chart.RecalcLayout(ChartControl.View.Context)
                                    _legendPanel.RecalcLayout(ChartControl.View.Context)
                                    ChartControl.RecalcLayout()
                                    ChartControl.Refresh()

                                End If

                            ElseIf _legend.DockMode = PanelDockMode.Left Then
                                ' Same as the top case, but the legend's width is reserved on the
                                ' left.
                                LarghezzaLegenda = CInt(_legend.Bounds.Width)

                                If _chart.Padding.Left.Value <> LarghezzaLegenda Then

                                    _chart.Padding = New NMarginsL(New NLength(LarghezzaLegenda), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage), New NLength(0, NRelativeUnit.ParentPercentage))
                                    _legend.RecalcLayout(ChartControl.View.Context)
                                    _chart.RecalcLayout(ChartControl.View.Context)
                                    _legendPanel.RecalcLayout(ChartControl.View.Context)
                                    ChartControl.RecalcLayout()
                                    ChartControl.Refresh()

                                End If

                            End If
                        End If
                    End If

                End If

            End Sub

            ''' <summary>
            ''' Lays the chart out as one shared track. The steps match ShowMultiTrackChart; the
            ''' difference comes from Multiple_Track_Count, which callers set to 1 before calling
            ''' this and which LayoutTracks reads when ResizeChart triggers it.
            ''' </summary>
            Private Sub ShowSingleTrackChart()

                Dim I As Integer
                Dim controlId As Integer

                Dim ChartRef As Integer
                Dim ctrlWin As CtrlWinClass
                Dim found As Boolean

                Dim TmpStr As String = ""

                ' With no updatable control there is nothing to plot, and the chart is left
                ' unchanged.
                If CountActiveChannels() = 0 Then Exit Sub

                '---------------------------------
                'crea series

                _legend.Visible = True

                ' While paused, the existing series are kept so the frozen data survives the
                ' rebuild. Otherwise they are recreated empty.
                If _snapshotMode = False Then
                    CreateSeries()
                End If

                ' Keeps the first five axes and removes the custom axes appended by an earlier
                ' pass. Without this, each rebuild would stack another right and left axis per
                ' channel.
                Do While _chart.Axes.Count > 5
                    _chart.Axes.RemoveAt(_chart.Axes.Count - 1)
                Loop

                ' The label font of the configurator taken from Axes(0) is resized to the window
                ' zoom factor and then assigned to the primary X axis.
                Dim LinearAxis As NCartesianAxis = CType(_chart.Axes(0), NCartesianAxis)

                Dim Linear As New NLinearScaleConfigurator

                '-----------------------------------------
                'LABELS & TITLES OF AXIS FONT SIZES
                '-------------------------------------------

                Linear = CType(LinearAxis.ScaleConfigurator, NLinearScaleConfigurator)
                Linear.LabelStyle.TextStyle = New NTextStyle(New System.Drawing.Font(Linear.LabelStyle.TextStyle.FontStyle.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor)))

                _chart.Axis(StandardAxis.PrimaryX).ScaleConfigurator = Linear


                For I = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)

                    ctrlWin = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    ChartRef = I - 1

                    TmpStr = GetChannelTitle(ctrlWin)

                    ' Each channel gets a right and a left custom axis. Each is visible if the
                    ' channel asks for it or if more than one track is shown; LayoutTracks later
                    ' sets the final visibility and position.
                    _series(ChartRef).RightAxis = _chart.Axes.AddCustomAxis(AxisOrientation.Vertical, AxisDockZone.FrontRight)
                    _series(ChartRef).RightAxis.Visible = ((ctrlWin.RightAxisIsVisible Or MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count > 1))


                    _series(ChartRef).LeftAxis = _chart.Axes.AddCustomAxis(AxisOrientation.Vertical, AxisDockZone.FrontLeft)
                    _series(ChartRef).LeftAxis.Visible = ((ctrlWin.LeftAxisIsVisible Or MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count > 1))


                    ' The series is taken off the primary Y axis and bound to its own right axis,
                    ' so each channel is scaled to its own limits rather than a shared range.
                    _series(ChartRef).Series.DisplayOnAxis(StandardAxis.PrimaryY, False)
                    _series(ChartRef).Series.DisplayOnAxis(_series(ChartRef).RightAxis.AxisId, True)


                Next

                ChartControl.Visible = True
                ChartControl.Refresh()

                ' ResizeChart fits the control to the panel and then runs ChooseTrackLayout, which
                ' positions and colours the axes created above.
                ResizeChart()

            End Sub


            ''' <summary>
            ''' Derives the per-channel scale from the graph limits. offsetd is minus the minimum
            ''' and scaled is 100 over the span. For example, limits 20 and 120 give offsetd = -20
            ''' and scaled = 100 / 100 = 1.0, and limits 0 and 200 give scaled = 0.5. The limits are
            ''' also stored back on the control, where LayoutTracks takes them as the axis range.
            ''' </summary>
            Private Sub PrepareChannelScale(ByVal channelId As Short, ByVal ctrlWin As CtrlWinClass)

                '-------------------------------------------
                'Inserimento valori percentuale in scala
                '-----------------------------------------------------

                If CountActiveChannels() > 12 Then
                    Exit Sub
                End If

                If ctrlWin.CtrlAggiornabile = False Then
                    Exit Sub
                End If

                ' Type 6 controls are skipped. RefreshChannels passes only types 2 and 11, so this
                ' matters only for other callers.
                If ctrlWin.tipo = 6 Then
                    Exit Sub
                End If

                ' The MinGraph and MaxGraph columns must exist before GetGraphLimits reads them
                ' from a matched row.
                EnsureGraphLimitColumns(ctrlWin.DbMisCompleto_get())

                Dim Limit_MINIMUM_ING As Double
                Dim Limit_MAXIMUM_ING As Double

                GetGraphLimits(ctrlWin, Limit_MINIMUM_ING, Limit_MAXIMUM_ING)

                With ctrlWin

                    ' offset and scaleLimited are the resolved limits that GetGraphLimits has
                    ' already cached on the control.
                    Dim offset As Double = Limit_MINIMUM_ING

                    Dim scaleLimited As Double = Limit_MAXIMUM_ING

                    'scale  factor
                    .StripChartValues.offsetd = -offset
                    .StripChartValues.scaled = 100.0 / (scaleLimited - offset)

                    .Custom_TEXTCONTROL_LimMinimum_ING_scaled = offset
                    .Custom_TEXTCONTROL_LimMaximum_ING_scaled = scaleLimited

                    'color
                    If ctrlWin.GraphColor = 0 Then
                        ctrlWin.GraphColor = RGB(System.Drawing.Color.Black.R, System.Drawing.Color.Black.G, System.Drawing.Color.Black.B)
                    End If

                End With

            End Sub


            ''' <summary>
            ''' Opens the strip chart properties dialog modally, then rebuilds the chart by leaving
            ''' strip chart mode and entering it again with the current track mode, so changes made
            ''' in the dialog take effect.
            ''' </summary>
            Private Sub EditProperties()

                If CountActiveChannels() = 0 Then Exit Sub

                'Disattiva aggiornamento dati
                StripChartTimer.RefreshEnabled = False

                ' Both the refresh and the InStripChartLogging flag are off before WaitForPendingWorker
                ' runs. The flag's earlier value is restored only after the chart has been rebuilt
                ' below.
                App.DeviceStatus.CalibrationTools.currentActivePageNO = _windowIndex

                ' The logging flag's current value is kept so that it can be put back once the
                ' rebuild below is complete.
                Dim InStripChartLoggingOld As Boolean = AppContext.AppContext.InStripChartLogging
                AppContext.AppContext.InStripChartLogging = False

                ApplicationRuntime.PollingModule.WaitForPendingWorker()

                MelriZaCommonModule.FormStates(_windowIndex).Modifica_Abilitata = True

                ' Q8PrxqlCDJL is saved, held True while the dialog is open and restored right
                ' after it closes. OnIntervalClick follows the same pattern around its list
                ' dialog.
                Dim _modifica_ammessa As Boolean = AppContext.AppContext.Q8PrxqlCDJL
                AppContext.AppContext.Q8PrxqlCDJL = True

                My.Forms.FrmStripChartProp2.ShowDialog(My.Forms.frmMDI)

                AppContext.AppContext.Q8PrxqlCDJL = _modifica_ammessa

                MelriZaCommonModule.FormStates(_windowIndex).Modifica_Abilitata = False

                ' The window is still in the strip chart sub-mode here, so the exit runs the full
                ' teardown, including StopLogging, before EnterDisplayMode builds everything
                ' again.
                ExitStripChartMode(False)

                EnterDisplayMode(True, MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track)

                AppContext.AppContext.InStripChartLogging = InStripChartLoggingOld

            End Sub


            Private Sub OnZoomInClick(ByVal b As Object, ByVal e As System.EventArgs)

                ZoomIn()

            End Sub

            ''' <summary>
            ''' Halves the visible X width, centred on the cursor line. ChartControl.Tag holds the
            ''' width in seconds; ToggleSnapshotMode sets it to the full interval. For example, Tag
            ''' 64 with the cursor at 10 gives width 32 and a view from -6 to 26. CInt rounds halves
            ''' to even, so 3 becomes 2 and 5 also becomes 2. The method returns once the width is 1
            ''' or less.
            ''' </summary>
            Public Sub ZoomIn()

                If CType(ChartControl.Tag, Short) <= 1 Then
                    Return
                End If

                Dim minView As Double
                Dim maxView As Double

                Dim newTag As Integer
                Dim volta As Integer

                newTag = CInt(CInt(ChartControl.Tag) / 2)

                volta = newTag

                Dim scale1 As Double = volta
                ' ConstLines(0) is the cursor line added by AddCursorLine. It exists only in
                ' snapshot mode, which is why the key and button paths that reach this method act
                ' only when paused.
                Dim cl As NAxisConstLine = ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(0)

                'Get the new Min and Max to fit the New Constant Line in scale
                minView = cl.Value - scale1 / 2
                maxView = cl.Value + scale1 / 2

                'Set the new limits
                ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).View = New NRangeAxisView(New NRange1DD(minView, maxView), True, True)

                ChartControl.Tag = CType(newTag, Integer)
                ChartControl.Refresh()

            End Sub


            Private Sub OnZoomOutClick(ByVal b As Object, ByVal e As System.EventArgs)

                ZoomOut()

            End Sub


            ''' <summary>
            ''' Doubles the visible width, centred on the cursor, up to ChartSecondInterval. Once
            ''' doubling would pass half the interval, the width jumps straight to the full
            ''' interval. With interval 64: 16 becomes 32 and 32 becomes 64. With interval 100: 25
            ''' becomes 50, but 30 becomes 100 because 60 is more than 50.
            ''' </summary>
            Private Sub ZoomOut()

                ' Already showing the full interval (or more), so there is nothing to widen.
                If CType(ChartControl.Tag, Short) >= MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval Then
                    Return
                End If

                Dim minView As Double
                Dim maxView As Double

                Dim newTag As Short

                newTag = CShort(CShort(ChartControl.Tag) * 2)

                If newTag > MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval Then
                    newTag = CShort(MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval)
                ElseIf newTag > MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval / 2 Then
                    newTag = CShort(MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval)
                End If

                Dim scale1 As Double = newTag

                Dim cl As NAxisConstLine = ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(0)

                'Get the new Min and Max to fit the New Constant Line in scale
                minView = cl.Value - scale1 / 2
                maxView = cl.Value + scale1 / 2

                'Set the new limits
                ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).View = New NRangeAxisView(New NRange1DD(minView, maxView), True, True)

                ChartControl.Tag = CType(newTag, Integer)

                ChartControl.Refresh()

            End Sub


            ''' <summary>
            ''' ActivateWindowByIndex returning False aborts the action. Most toolbar handlers here
            ''' start with the same guard.
            ''' </summary>
            Private Sub OnPropertiesClick(ByVal b As Object, ByVal e As System.EventArgs)

                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

                EditProperties()

            End Sub

            Private Sub OnSingleMultipleClick(ByVal b As Object, ByVal e As System.EventArgs)

                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

                ' The track mode cannot change while paused, since the frozen series would be
                ' rebuilt.
                If _snapshotMode = True Then
                    Return
                Else
                    ' The logging flag is cleared and the pending worker awaited before the series
                    ' are rebuilt, then the flag is restored, mirroring EditProperties.
                    Dim loggingEnabled As Boolean = AppContext.AppContext.InStripChartLogging
                    AppContext.AppContext.InStripChartLogging = False

                    ApplicationRuntime.PollingModule.WaitForPendingWorker()

                    ' Switches to multi-track only from single-track and only when more than one
                    ' series exists. Every other case lands in single-track, so with a single
                    ' channel the click keeps or restores single-track.
                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track = False And ChartControl.Charts(0).Series.Count > 1 Then

                        MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track = True
                        ' LayoutTracks divides the chart height by the series count whenever this
                        ' count is above 1.
                        MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = CountActiveChannels()
                        ShowMultiTrackChart()
                    Else
                        MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track = False
                        MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1
                        ShowSingleTrackChart()
                    End If

                    _stripChartActive = True

                    MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                    AppContext.AppContext.InStripChartLogging = loggingEnabled

                End If

            End Sub

            ''' <summary>
            ''' Offers the powers of two from 2 to 256 seconds as time intervals. The chosen value
            ''' becomes ChartSecondInterval for this window.
            ''' </summary>
            Private Sub OnIntervalClick(ByVal b As Object, ByVal e As System.EventArgs)

                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

                ' StripChartTimer.LastVisibleIndex is seeded with the current interval so that the
                ' list can preselect it.
                StripChartTimer.LastVisibleIndex = CShort(MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval)

                Dim i As Short
                Dim ValoreSelezionato As Boolean
                Dim intervalList As MelriZa.ListContainer = New MelriZa.ListContainer

                intervalList.SetTitle(_owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Text)
                intervalList.ListContainer_Style = intervalList.NORMAL_LIST

                intervalList.ClearList()

                ValoreSelezionato = False

                For i = 1 To 8

                    ' 2 ^ i is a Double, and Str puts a leading space before positive numbers, so
                    ' i = 3 adds " 8". Val later parses the selected text back into a number.
                    intervalList.AddItem(Str(2 ^ i), i, "")
                    ' An exact match preselects its row. The list is zero-based, hence i - 1.
                    If (2 ^ i) = StripChartTimer.LastVisibleIndex Then
                        intervalList.ListContainer_FirstSelectedIndex = i - 1
                        ValoreSelezionato = True
                    End If

                Next

                Dim min As Integer
                Dim Pos_min As Short
                Dim tmpInt As Integer
                ' If no row matched, the nearest power of two is chosen, with ties going to the
                ' smaller value because of the strict comparison. An interval of 48 is 16 away
                ' from both 32 and 64, so 32 is chosen. An interval of 300 selects 256. If every
                ' distance is 256 or more (for example an interval of 600), Pos_min stays 0 and
                ' the first row is preselected.
                min = 128 * 2

                If Not ValoreSelezionato Then
                    For i = 1 To 8

                        tmpInt = CInt(2 ^ i)
                        If Math.Abs(tmpInt - StripChartTimer.LastVisibleIndex) < min Then
                            Pos_min = CShort(i - 1)
                            min = Math.Abs(tmpInt - StripChartTimer.LastVisibleIndex)
                        End If
                    Next
                    intervalList.ListContainer_FirstSelectedIndex = Pos_min
                End If

                Dim _modifica_ammessa As Boolean = AppContext.AppContext.Q8PrxqlCDJL
                AppContext.AppContext.Q8PrxqlCDJL = True

                intervalList.ShowDialog(My.Forms.frmMDI)

                AppContext.AppContext.Q8PrxqlCDJL = _modifica_ammessa

                ' The new interval is applied only when exactly one entry is selected. Otherwise
                ' the list is disposed and nothing changes.
                If intervalList.ListContainer_SelectedCount = 1 Then

                    Dim loggingEnabled As Boolean = AppContext.AppContext.InStripChartLogging
                    AppContext.AppContext.InStripChartLogging = False

                    ApplicationRuntime.PollingModule.WaitForPendingWorker()

                    ' For example, the selected text " 16" becomes 16. It is stored both on the
                    ' timer and as the window's ChartSecondInterval.
                    StripChartTimer.LastVisibleIndex = CShort(Val(intervalList.ListContainer_SelectedString(0)))
                    intervalList.Dispose()

                    MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval = StripChartTimer.LastVisibleIndex

                    ' EnforceMinimumSize ends with ResizeChart, so the tracks are laid out again
                    ' after the interval changes.
                    ResetTimeWindow()
                    EnforceMinimumSize()

                    MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                    AppContext.AppContext.InStripChartLogging = loggingEnabled

                Else

                    intervalList.Dispose()

                End If

            End Sub

            Private Sub OnPauseClick(ByVal b As Object, ByVal e As System.EventArgs)

                ToggleSnapshotMode()

            End Sub

            ''' <summary>
            ''' Returns a new DotNetBar RadialMenuItem that shows the given text and symbol.
            ''' </summary>
            Private Function CreateRadialMenuItem(ByVal itemText As String, ByVal itemSymbol As String) As BaseItem

                Dim _RadialMenuItem_2 As New RadialMenuItem()

                _RadialMenuItem_2.Text = itemText
                _RadialMenuItem_2.Symbol = itemSymbol

                Return _RadialMenuItem_2

            End Function

            '-------------------------------------------------------------------------------
            '  Legend layout
            '-------------------------------------------------------------------------------

            Public Sub OnLegendTopClick(ByVal b As Object, ByVal e As System.EventArgs)

                ' Clicking the already active side does nothing. Otherwise the four menu checks
                ' are kept mutually exclusive, the side is saved in FormStates (where CreateLegend
                ' reads it on the next rebuild), and the padding is updated.
                If MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Top Then Exit Sub

                _owner.ContentPanel.LegendDockModeTop.Checked = True
                _owner.ContentPanel.LegendDockModeRight.Checked = False
                _owner.ContentPanel.LegendDockModeBottom.Checked = False
                _owner.ContentPanel.LegendDockModeLeft.Checked = False

                MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Top
                _legend.DockMode = CType(MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode, PanelDockMode)
                ' A top or bottom legend wraps its items horizontally; the left and right handlers
                ' use ColsOnly instead, the same choice CreateLegend makes.
                _legend.Data.ExpandMode = LegendExpandMode.HorzWrap
                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                UpdateLegendPadding()

            End Sub


            ''' <summary>
            ''' Moves the legend to the right side, using a single column of items, and reserves its
            ''' width through UpdateLegendPadding.
            ''' </summary>
            Public Sub OnLegendRightClick(ByVal b As Object, ByVal e As System.EventArgs)

                If MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Right Then Exit Sub

                _owner.ContentPanel.LegendDockModeTop.Checked = False
                _owner.ContentPanel.LegendDockModeRight.Checked = True
                _owner.ContentPanel.LegendDockModeBottom.Checked = False
                _owner.ContentPanel.LegendDockModeLeft.Checked = False

                MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Right
                _legend.DockMode = CType(MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode, PanelDockMode)
                _legend.Data.ExpandMode = LegendExpandMode.ColsOnly
                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                UpdateLegendPadding()

            End Sub


            ''' <summary>
            ''' Moves the legend to the bottom with wrapped rows and reserves its height through
            ''' UpdateLegendPadding.
            ''' </summary>
            Public Sub OnLegendBottomClick(ByVal b As Object, ByVal e As System.EventArgs)

                If MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Bottom Then Exit Sub

                _owner.ContentPanel.LegendDockModeTop.Checked = False
                _owner.ContentPanel.LegendDockModeRight.Checked = False
                _owner.ContentPanel.LegendDockModeBottom.Checked = True
                _owner.ContentPanel.LegendDockModeLeft.Checked = False

                MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Bottom
                _legend.DockMode = CType(MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode, PanelDockMode)
                _legend.Data.ExpandMode = LegendExpandMode.HorzWrap
                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                UpdateLegendPadding()

            End Sub


            ''' <summary>
            ''' Moves the legend to the left side, using a single column of items, and reserves its
            ''' width through UpdateLegendPadding.
            ''' </summary>
            Public Sub OnLegendLeftClick(ByVal b As Object, ByVal e As System.EventArgs)

                If MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Left Then Exit Sub

                _owner.ContentPanel.LegendDockModeTop.Checked = False
                _owner.ContentPanel.LegendDockModeRight.Checked = False
                _owner.ContentPanel.LegendDockModeBottom.Checked = False
                _owner.ContentPanel.LegendDockModeLeft.Checked = True

                MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode = PanelDockMode.Left
                _legend.DockMode = CType(MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode, PanelDockMode)
                _legend.Data.ExpandMode = LegendExpandMode.ColsOnly
                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

                UpdateLegendPadding()

            End Sub

            '*****************************************************************************
            '  Switches between live and snapshot (paused) mode
            '*****************************************************************************

            Public Sub ToggleSnapshotMode()

                ' Switching to paused hides the buttons that would rebuild the series (snapshot,
                ' track mode, interval, properties) and shows zoom. Resuming reverses both sets.
                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

                If _snapshotMode = False Then
                    _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = False

                    _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = False

                    _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = False

                    _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = False

                    ' Set before the cursor is added, so that AppendDataPoints stops adding points
                    ' and the data under the cursor stays fixed.
                    _snapshotMode = True

                    AddCursorLine()

                    _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = True
                    _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = True

                    _owner.ContentPanel.RollToolBar_R.RecalcLayout()
                    _owner.ContentPanel.RollToolBar_R.Refresh()

                    ' The zoom width starts at the full interval, so ZoomOut has no effect until
                    ' ZoomIn has narrowed it.
                    ChartControl.Tag = MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval

                Else

                    _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
                    _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False

                    ' The cursor is removed and _snapshotMode cleared before the rebuild. The
                    ' Show*TrackChart calls therefore run CreateSeries, which discards the paused
                    ' data, and the chart resumes empty.
                    ClearCursorLines()

                    _snapshotMode = False

                    'ricrea strip chart con modalita' selezionata prima della pausa
                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track = True Then
                        ShowMultiTrackChart()
                    Else
                        ShowSingleTrackChart()
                    End If

                    _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True

                    _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True

                    _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True

                    _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True

                    _owner.ContentPanel.RollToolBar_R.RecalcLayout()
                    _owner.ContentPanel.RollToolBar_R.Refresh()

                End If

            End Sub


            Public Sub AddCursorLine()

                Dim line As NAxisConstLine = ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines.Add()
                ' The line is first placed one unit past the end of the view, then moved to the
                ' middle. For a view from -64 to 0 it starts at 1. x = -32 is passed to
                ' MoveCursorToValue, and HighlightPoints then snaps the line to the selected
                ' point's X.
                line.Value = ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ViewRange.End + 1.0

                line.StrokeStyle.Color = System.Drawing.Color.Red
                line.StrokeStyle.Width = New NLength(3)
                line.FillStyle = New NColorFillStyle(New NArgbColor(125, Color.Red))

                Dim x As Single = CSng((ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ViewRange.Begin + ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ViewRange.End) / 2.0)

                MoveCursorToValue(x)

            End Sub

            Public Sub ClearCursorLines()

                ' Removes every constant line on the X axis. ZoomIn, ZoomOut and HighlightPoints
                ' all read ConstLines(0), so they must not run after this until a new cursor is
                ' added.
                ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines.Clear()

            End Sub

            Private Sub OnExitClick(ByVal b As Object, ByVal e As System.EventArgs)

                ' In the strip chart sub-mode this leaves it, because RefreshModeDisplay calls
                ' ExitStripChartMode.
                RefreshModeDisplay(False, False)
                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

            End Sub

            Private Sub OnSnapshotClick(ByVal b As Object, ByVal e As System.EventArgs)

                ' Clicks within 300 ms of the last accepted one are dropped, so a double click
                ' produces a single snapshot.
                If Math.Abs(System.Environment.TickCount - _lastSnapshotTick) < 300 Then
                    Return
                End If

                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

                ' Switches the log trigger formula from "1=2", set by InitializeLogging, to "1=1".
                ' The log's trigger handling, configured there with 32 for sBefore and 0 for
                ' sAfter, then carries out the capture.
                _owner.Log.triggerModeLogging.SetFormula(AppContext.AppContext.MainForm, MelriZaCommonModule.IsGridVisible, "1=1", True, AppContext.AppContext.AlterDeviceMode)

                _lastSnapshotTick = System.Environment.TickCount

            End Sub

            Private Sub OnToolBarMouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

                ' Mouse-down on the toolbar is forwarded to the window's item controller, so the
                ' toolbar area behaves like the rest of the window.
                MelriZaCommonModule.ItemControllers(_windowIndex).OnAreaMouseDown(b, e)

            End Sub

            Private Sub OnToolBarClick(ByVal b As Object, ByVal e As System.EventArgs)

                ' A toolbar click only brings this window to the front.
                If CalibrationTools.ActivateWindowByIndex(_windowIndex) = False Then Exit Sub

            End Sub


            '===================================================================
            '   Adds the graph limit columns to the channel table when missing
            '===================================================================

            Private Sub EnsureGraphLimitColumns(ByVal var_store As String)

                ' Both flags stay False when setCurrentDtb fails, which makes the block below try
                ' again to add both columns.
                Dim HasMin As Boolean
                Dim HasMax As Boolean

                ' The channel table is examined only if the file at the path, after
                ' CleanMultiDeviceSuffix, exists.
                If File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(var_store)) Then

                    If MelriZaCommonModule.FormStates(_windowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, var_store, AppContext.AppContext.DeviceCatalog) Then

                        Dim x As System.Data.DataTable
                        x = MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")

                        Dim TmpInt As Short = CShort(Val(x.Columns.Count))
                        Dim i As Integer

                        HasMin = False
                        HasMax = False

                        ' A plain scan over the column names. The names are compared with = under
                        ' the file's Option Compare setting.
                        For i = 0 To TmpInt - 1
                            If x.Columns.Item(i).ColumnName = "MinGraph" Then HasMin = True
                            If x.Columns.Item(i).ColumnName = "MaxGraph" Then HasMax = True
                        Next

                    End If

                    ' Missing MinGraph or MaxGraph columns are added to the in-memory Channels
                    ' table, so the row reads in GetGraphLimits find the columns (with DBNull
                    ' values in rows that have no data).
                    If HasMin = False Or HasMax = False Then

                        If MelriZaCommonModule.FormStates(_windowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, var_store, AppContext.AppContext.DeviceCatalog) Then

                            Dim x As System.Data.DataTable = MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")

                            If HasMin = False Then x.Columns.Add(AggiungiCampo("MinGraph", 7, Nothing))

                            If HasMax = False Then x.Columns.Add(AggiungiCampo("MaxGraph", 7, Nothing))

                        End If
                    End If

                End If

            End Sub

            ''' <summary>
            ''' Resolves a channel's graph range in priority order. Limits already cached on the
            ''' control win if they differ by more than 0.01. Otherwise the default is 0 up to
            ''' MAXBYTEWORD of the variable size, replaced by MinGraph and MaxGraph from the single
            ''' matching channel row when those are set. Whatever results is cached on the control,
            ''' so later calls take the first branch.
            ''' </summary>
            Private Sub GetGraphLimits(ByVal ctrlWin As CtrlWinClass, ByRef Limit_MINIMUM_ING As Double, ByRef Limit_MAXIMUM_ING As Double)

                ' For example, cached limits 0 and 100 are returned at once, while cached limits
                ' of 0 and 0 go on to the table lookup.
                If System.Math.Abs(ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled - ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled) > 0.01 Then
                    Limit_MINIMUM_ING = ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled
                    Limit_MAXIMUM_ING = ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled
                    Exit Sub

                Else
                    Limit_MINIMUM_ING = 0

                    ' The size comes from CustomSize if that is 0 or more, else from DtbNByte if
                    ' that is 0 or more, else 1. The value must fit CByte, which accepts 0 to 255.
                    If ctrlWin.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) >= 0 Then
                        Limit_MAXIMUM_ING = MAXBYTEWORD(CByte(ctrlWin.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))

                    ElseIf ctrlWin.DtbNByte >= 0 Then
                        Limit_MAXIMUM_ING = MAXBYTEWORD(CByte(ctrlWin.DtbNByte))

                    Else : Limit_MAXIMUM_ING = MAXBYTEWORD(1)

                    End If

                    If System.IO.File.Exists(AppContext.AppContext.DeviceCatalog.CleanMultiDeviceSuffix(ctrlWin.DbMisCompleto_get())) Then

                        If MelriZaCommonModule.FormStates(_windowIndex).setCurrentDtb(AppContext.AppContext.MainForm, AppContext.AppContext.RemoteDeviceManager, ctrlWin.DbMisCompleto_get(), AppContext.AppContext.DeviceCatalog) Then

                            Dim x As System.Data.DataTable = MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")

                            ' Device 0's ElfOriented flag for this variable picks both the base
                            ' view and the lookup key: FactoryName when the flag is True, TabAdr
                            ' when it is False.
                            Dim Dv As DataView = MelriZaCommonModule.FormStates(_windowIndex).CurrentChannelBaseView(AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrlWin.DbMisBasePuro_get()).ElfOriented)

                            Dim foundRows As DataRowView()

                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrlWin.DbMisBasePuro_get()).ElfOriented = True Then

                                Dim rowFilter As String
                                ' Single quotes are doubled because the name is placed inside a
                                ' quoted literal in the DataView RowFilter expression.
                                Dim escapedFactoryName As String = Replace(ctrlWin.VarAddressAndSize.VarSource.FactoryName, "'", "''")

                                ' Type 6 controls match rows whose Type is odd; all other controls
                                ' match rows whose Type is even.
                                If ctrlWin.tipo = 6 Then

                                    rowFilter = "(FactoryName = '" & escapedFactoryName & "') AND (Type % 2 = 1)"
                                Else

                                    rowFilter = "(FactoryName = '" & escapedFactoryName & "') AND ((Type % 2 = 0))"
                                End If

                                ' The Validated and Open conditions are added only when those
                                ' columns exist. Open is required only for an encrypted device.
                                If x.Columns.Contains("Validated") Then
                                    rowFilter = rowFilter & " AND (Validated=true)"
                                End If

                                If x.Columns.Contains("Open") Then
                                    If MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                                        rowFilter = rowFilter & " AND (Open = True)"
                                    End If
                                End If

                                Dv.RowFilter = rowFilter

                                ' FindRows searches on the Sort column, so Sort has to be the key
                                ' column before the lookup.
                                Dv.Sort = "FactoryName"

                                foundRows = Dv.FindRows(New [Object]() {ctrlWin.VarAddressAndSize.VarSource.FactoryName})

                                ' The found rows and the factory name go through
                                ' RiduciRigheInBaseACase2 before the single-match test below.
                                RiduciRigheInBaseACase2(foundRows, "FactoryName", ctrlWin.VarAddressAndSize.VarSource.FactoryName, AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrlWin.DbMisBasePuro_get()).ElfOriented)
                            Else
                                Dim rowFilter As String
                                rowFilter = "TabAdr=" & Str(ctrlWin.VarAddressAndSize.VarSource.StaticTableIndex)
                                If x.Columns.Contains("Open") Then
                                    If MelriZaCommonModule.FormStates(_windowIndex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
                                        rowFilter = rowFilter & " AND (Open = True)"
                                    End If
                                End If

                                Dv.RowFilter = rowFilter

                                Dv.Sort = "TabAdr"

                                foundRows = Dv.FindRows(New [Object]() {Str(ctrlWin.VarAddressAndSize.VarSource.StaticTableIndex)})

                            End If


                            ' Limits are taken from the table only when exactly one row matches.
                            ' No row or several rows leave the defaults in place.
                            If foundRows.Length = 1 Then

                                ' A DBNull cell keeps the default for that end. Val reads the
                                ' stored value as a number.
                                If Not IsDBNull(foundRows(0).Item("MinGraph")) Then

                                    ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled = Val(foundRows(0).Item("MinGraph"))
                                    Limit_MINIMUM_ING = ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled

                                End If

                                If Not IsDBNull(foundRows(0).Item("MaxGraph")) Then
                                    ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled = Val(foundRows(0).Item("MaxGraph"))
                                    Limit_MAXIMUM_ING = ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled

                                End If


                                ' A range narrower than 0.01 is replaced by the size-based
                                ' default. For example, MinGraph 50 and MaxGraph 50 give a span of
                                ' 0, so the limits become 0 and MAXBYTEWORD of the size.
                                If Limit_MAXIMUM_ING - Limit_MINIMUM_ING < 0.01 Then
                                    Limit_MINIMUM_ING = 0

                                    If ctrlWin.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) >= 0 Then
                                        Limit_MAXIMUM_ING = MAXBYTEWORD(CByte(ctrlWin.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)))

                                    ElseIf ctrlWin.DtbNByte >= 0 Then
                                        Limit_MAXIMUM_ING = MAXBYTEWORD(CByte(ctrlWin.DtbNByte))

                                    Else : Limit_MAXIMUM_ING = MAXBYTEWORD(1)

                                    End If
                                End If

                            End If

                        End If

                    End If

                    ' The resolved limits are cached on the control. PrepareChannelScale and
                    ' LayoutTracks read them from there.
                    ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled = Limit_MINIMUM_ING
                    ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled = Limit_MAXIMUM_ING

                End If

            End Sub


            ''' <summary>
            ''' Returns the default height of a new StatusStrip plus the session strip's height when
            ''' that strip is visible, as the space reserved at the bottom of the panel.
            ''' </summary>
            Public Function GetStatusBarHeight() As Integer

                Dim fullbottomMargin As Integer

                Dim statusStripProbe As New StatusStrip

                fullbottomMargin = statusStripProbe.Height

                If _owner.ContentPanel.SessionStrip.Visible Then fullbottomMargin = fullbottomMargin + _owner.ContentPanel.SessionStrip.Height

                Return fullbottomMargin

            End Function


            '-------------------------------------------------------------------------------
            ' Presenta form in modalita' strip chart
            ' True : esito Positivo
            '-------------------------------------------------------------------------------

            Public Function EnterDisplayMode(ByVal showMessages As Boolean, ByVal Multi As Boolean) As Boolean

                ' The child form's minimum size is raised to 350 by 350 while the chart is shown.
                ' Without a child form, the VScrollBarO control is hidden instead.
                ' ExitStripChartMode restores both.
                If IsNothing(_owner.ChildForm) = False Then
                    Dim imposedSize As Size
                    imposedSize.Width = 350
                    imposedSize.Height = 350

                    If ActiveWindowProvider.IsMetroStyle = False Then
                        DirectCast(_owner.ChildForm, MelriZa.ChildForm_NATIVE).MinimumSize = imposedSize
                    Else
                        DirectCast(_owner.ChildForm, MelriZa.ChildForm_METRO).MinimumSize = imposedSize
                    End If

                Else

                    _owner.ContentPanel.Controls("VScrollBarO").Visible = False
                End If


                ' Clears the editing state: the properties panel is hidden and the selection
                ' removed, so no control stays selected under the chart.
                PropertiesPanel.FormController.HideForm(True)

                _owner.ContentPanel.Refresh()

                _owner.DeselectAll()

                _owner.RefreshSelection(3, False)

                'disattiva log
                StopLogging()

                'count components

                Dim channelCount As Short

                ' Every cached control is checked. A control of any type other than 2 or 11 ends
                ' the method with message 58 and False, whether or not it is updatable. Type 2 and
                ' 11 controls count only when updatable. The steps already done above (size,
                ' scrollbar, properties panel, selection, logging) remain in effect when returning
                ' here.
                For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(_windowIndex).Values

                    With ctrl

                        Select Case .tipo

                            Case 2, 11
                                If .CtrlAggiornabile Then
                                    channelCount = CShort(channelCount + 1)
                                End If

                            Case Else
                                If showMessages = True Then
                                    Dim messageArgs As String() = {}
                                    Dim ris As MsgBoxResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 58, messageArgs)
                                End If

                                Return False

                        End Select

                    End With

                Next


                ' More than 12 channels shows message 59 with "12" as its argument. Zero channels
                ' returns False without a message.
                If channelCount > 12 Then
                    If showMessages = True Then

                        Dim messageArgs As String() = {Str(CType(12, Byte))}
                        Dim ris As MsgBoxResult = DialogService.MessageBoxHelper.ShowMessage(AppContext.AppContext.MainForm, AppContext.AppContext.LanguageData, AppContext.AppContext.CommonMenu, MelriZaCommonModule.OperatorName, MsgBoxStyle.OkOnly, 59, messageArgs)

                    End If

                    Return False

                ElseIf channelCount = 0 Then
                    Return False
                End If


                'FACCIO GRAFICI
                '****************************************************************************************************

                Dim hiddenControl As Control

                ' Every control the owner lists in ControlsByKey is hidden so that only the chart
                ' shows in the panel.
                For Each hiddenControl In _owner.ControlsByKey

                    hiddenControl.Visible = False

                Next

                ChartControl.Visible = True

                ' Toolbar and legend menu texts are loaded as phrases keyed under "frmWinEditor",
                ' refreshed each time the mode is entered.
                _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON1", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_CONTINUO_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON2", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON3", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON4", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON5", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_LEGENDA_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON10", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON6", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON7", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON8", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLBUTTON9", Nothing))
                _owner.ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Text = Trim(AppContext.AppContext.LoadPhrase("frmWinEditor", "ROLLGALLERYTAB", Nothing))
                _owner.ContentPanel.LegendDockModeTop.Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "LEGEND_DOCKMODE_TOP", Nothing)
                _owner.ContentPanel.LegendDockModeRight.Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "LEGEND_DOCKMODE_RIGHT", Nothing)
                _owner.ContentPanel.LegendDockModeBottom.Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "LEGEND_DOCKMODE_BOTTOM", Nothing)
                _owner.ContentPanel.LegendDockModeLeft.Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "LEGEND_DOCKMODE_LEFT", Nothing)

                _owner.ContentPanel.LegendDockModeTop.Checked = False
                _owner.ContentPanel.LegendDockModeRight.Checked = False
                _owner.ContentPanel.LegendDockModeBottom.Checked = False
                _owner.ContentPanel.LegendDockModeLeft.Checked = False

                ' The dock menu check is set to match the saved legend side. An unknown value
                ' leaves all four unchecked.
                Select Case MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode
                    Case PanelDockMode.Top
                        _owner.ContentPanel.LegendDockModeTop.Checked = True
                    Case PanelDockMode.Right
                        _owner.ContentPanel.LegendDockModeRight.Checked = True
                    Case PanelDockMode.Bottom
                        _owner.ContentPanel.LegendDockModeBottom.Checked = True
                    Case PanelDockMode.Left
                        _owner.ContentPanel.LegendDockModeLeft.Checked = True
                End Select

                _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Visible = True
                _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Visible = True
                _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Visible = True
                _owner.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Visible = True
                _owner.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Visible = True
                _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Visible = False
                _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Visible = False
                _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Visible = True

                ' A first height estimate. EnforceMinimumSize later calls ResizeChart, which sets
                ' the final size.
                ChartControl.Height = _owner.ContentPanel.ClientSize.Height - GetStatusBarHeight() - _owner.ContentPanel.RollToolBar_R.Height

                _owner.ContentPanel.RollToolBar_R.Enabled = True
                _owner.ContentPanel.RollToolBar_R.Visible = True
                _owner.ContentPanel.RollToolBar_R.Height = 35

                ' The sub-mode must be set before the calls below, because ResizeChart and
                ' UpdateLegendPadding return at once in any other sub-mode.
                MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                ' Order matters here. RefreshChannels builds _channelIds and the limits,
                ' RemoveLegend drops the previous legend, CreateSeries builds the series, and
                ' CreateLegendPanel adds legend items in the same order as those series.
                ResetTimeWindow()

                StripChartTimer.RefreshSingleStripChart()

                RefreshChannels()

                RemoveLegend()

                CreateSeries()

                CreateLegendPanel()

                If Multi = True Then

                    ' Multi-track gives every updatable channel its own band; single-track sets
                    ' the count to 1, so all channels share the full height.
                    MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = CountActiveChannels()
                    ShowMultiTrackChart()

                Else

                    MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1

                    ShowSingleTrackChart()

                End If

                EnforceMinimumSize()

                'Stripchart diventa attivo
                _stripChartActive = True

                ' Logging starts only after the chart is built and marked active.
                InitializeLogging()

                '****************************************************************************************************

                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_PROP_BUTTON.Click, AddressOf OnPropertiesClick

                ' Handlers are attached only on the successful path. ExitStripChartMode removes
                ' the same set, so each entry and exit stays balanced.
                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_SINGOLO_MULTIPLO_BUTTON.Click, AddressOf OnSingleMultipleClick

                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_INTERVALLO_BUTTON.Click, AddressOf OnIntervalClick

                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_PAUSA_BUTTON.Click, AddressOf OnPauseClick


                AddHandler _owner.ContentPanel.LegendDockModeTop.Click, AddressOf OnLegendTopClick
                AddHandler _owner.ContentPanel.LegendDockModeRight.Click, AddressOf OnLegendRightClick
                AddHandler _owner.ContentPanel.LegendDockModeBottom.Click, AddressOf OnLegendBottomClick
                AddHandler _owner.ContentPanel.LegendDockModeLeft.Click, AddressOf OnLegendLeftClick

                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_ESCI_BUTTON.Click, AddressOf OnExitClick
                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_IN_BUTTON.Click, AddressOf OnZoomInClick
                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_ZOOM_OUT_BUTTON.Click, AddressOf OnZoomOutClick

                AddHandler _owner.ContentPanel.ROLLTOOLBAR_R_SNAPSHOT_BUTTON.Click, AddressOf OnSnapshotClick
                AddHandler _owner.ContentPanel.RollToolBar_R.Click, AddressOf OnToolBarClick
                AddHandler _owner.ContentPanel.RollToolBar_R.MouseDown, AddressOf OnToolBarMouseDown


                Return True

            End Function

            Public Sub RefreshChannels()

                ' Control order is renumbered first so that BuildChannelList sorts by current
                ' write order.
                CalibrationTools.RenumberControlsOrder(_windowIndex)

                'attiva controllo su forma per analizzare tutti i canali
                BuildChannelList()

                Dim found As Boolean

                For TmpInt As Integer = 1 To UBound(_channelIds)

                    Dim controlId As Integer = _channelIds(TmpInt)
                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    With ctrlWin

                        Select Case .tipo

                            Case 2, 11
                                ' Only a control whose ID equals the one requested is scaled.
                                If .ID = controlId Then

                                    If (.CtrlAggiornabile) Then
                                        PrepareChannelScale(CShort(controlId), ctrlWin)
                                    End If

                                End If

                        End Select

                    End With

                Next

                'assegna colori di default alle curve e previene assenza di colore come processo di visualizzazione
                AssignDefaultColors()

            End Sub


            '-------------------------------------------------------------------------------
            ' Attiva il log snapshot dello strip chart
            '-------------------------------------------------------------------------------

            Public Sub InitializeLogging()

                ' A new log object replaces any existing _owner.Log. Its trigger formula starts as
                ' "1=2" and stays so until OnSnapshotClick sets "1=1".
                _owner.Log = New MelriZa.LogClass(MelriZa.LogModeEnum.STRIPCHARTSNAPSHOT, "Log") With {.triggerModeLogging_forEver = False}

                _owner.Log.triggerModeLogging.SetFormula(AppContext.AppContext.MainForm, MelriZaCommonModule.IsGridVisible, "1=2", True, AppContext.AppContext.AlterDeviceMode)

                _owner.Log.triggerModeLogging_sBefore = 32

                _owner.Log.triggerModeLogging_forEver = False

                _owner.Log.triggerModeLogging_sAfter = 0

                _owner.Log.triggerModeAlternativeInterval.Enabled = False

                Dim settingFlag As Boolean = False
                Dim settingValue As Long

                Dim idCanInFile As Boolean

                ' Logging settings are read from the "Log" section for LastDeviceName. For
                ' IDCanInFile, any nonzero value turns the option on.
                settingValue = CLng(Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "IDCanInFile", settingFlag)))

                If settingValue = 0 Then
                    idCanInFile = False
                Else
                    idCanInFile = True
                End If

                Dim semicolonReplacement As String

                settingFlag = False
                semicolonReplacement = AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "semi-colon_replacement", settingFlag)

                ' An empty replacement string defaults to "_" and is saved back, so later reads
                ' find a value.
                If semicolonReplacement = "" Then

                    semicolonReplacement = "_"

                    settingFlag = False
                    AppContext.AppContext.DeviceCatalog.Salva_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "semi-colon_replacement", semicolonReplacement, settingFlag, False)

                End If

                Dim deviceNameAsPrefix As Boolean

                settingFlag = False
                settingValue = CLng(Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "DeviceNameAsPrefixToChannelName", settingFlag)))

                ' The device-name prefix applies only when the stored value is exactly 1; any
                ' other number turns it off.
                If settingValue = 1 Then
                    deviceNameAsPrefix = True
                Else
                    deviceNameAsPrefix = False
                End If

                '-----------------------------------------
                ' 0 = Use Channel Name if not Empty string
                'Else = Use Field number
                '-----------------------------------------

                settingFlag = False
                settingValue = CLng(Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "ChannelName", settingFlag)))

                Dim Usa_Channel_CustomTitle As Boolean

                If settingValue = 0 Then
                    Usa_Channel_CustomTitle = True
                Else
                    Usa_Channel_CustomTitle = False
                End If

                '-------------------------------------------------------
                'format
                '--------------------------------------------------------

                settingFlag = False
                settingValue = CLng(Val(AppContext.AppContext.DeviceCatalog.Carica_Settaggi(AppContext.AppContext.RemoteDeviceManager, AppContext.AppContext.AlterDeviceMode, ClientHelpers.ClientUtilityModule.LastDeviceName, "Log", "TimeFormat", settingFlag)))

                Dim LogTimeDataOraSecondi As Boolean

                ' Any stored TimeFormat is forced to 0, so LogTimeDataOraSecondi ends up True
                ' whatever the setting holds.
                If settingValue <> 0 Then
                    settingValue = 0
                End If

                If settingValue = 0 Then
                    LogTimeDataOraSecondi = True
                Else
                    LogTimeDataOraSecondi = False
                End If
                '--------------------------------------------------------------------

                Dim formaSetupLog_AutoSaveIntervalValue_txt As String = "0"
                Dim formaSetupLog_StopAndRestartIntervalValue_txt As String = "0"

                ' Marks strip-chart logging as enabled for this window; StopLogging clears it.
                MelriZaCommonModule.FormStates(_windowIndex).StatoLogEnable_StripChart = True

                Dim sef As MelriZa.LogClass.LogParameters

                sef.formaSetupLog_puntoevirgola_Text = semicolonReplacement
                sef.formaSetupLog_LogDesc_Text = ""
                sef.formaSetupLog_Topt_0_Checked = LogTimeDataOraSecondi
                sef.formaSetupLog_channelname_customtitle_option_Checked = Usa_Channel_CustomTitle
                sef.formaSetupLog_DeviceNameAsPrefixToChannelName_Checked = deviceNameAsPrefix
                sef.formaSetupLog_AutoSaveIntervalValue_text = formaSetupLog_AutoSaveIntervalValue_txt
                sef.formaSetupLog_StopAndRestartIntervalValue_text = formaSetupLog_StopAndRestartIntervalValue_txt
                sef.formaSetupLog_PlaySound = False
                sef.formaSetupLog_idcaninfile_Checked = idCanInFile

                ' Both the regular and the alternative log intervals are passed as the text
                ' "0.015".
                sef.formaSetupLog_LogTime_Text = "0.015"
                sef.formaSetupLog_LogAlternativeTime_Text = "0.015"

                '----------------------------------------------

                sef.formaSetupLog_EBL_Checked = True
                ' Of the three format flags, only EBL is set.
                sef.formaSetupLog_ETL_Checked = False
                sef.formaSetupLog_MDF_Checked = False
                sef.formaSetupLog_MDF_Extension = "DAT"
                sef.formaSetupLog_CustomLogFileName = False

                ' The window index is passed for both index arguments of Gestione_Log_Start.
                _owner.Log.Gestione_Log_Start(sef, _windowIndex, _windowIndex)

            End Sub


            '-------------------------------------------------------------------------------
            ' Disattiva modalita' stripchart snapshot
            ' Chiude file di log
            '-------------------------------------------------------------------------------

            Public Sub StopLogging()

                Dim TmpInt As Integer
                Dim controlId As Integer
                Dim found As Boolean

                Dim ctrlWin As CtrlWinClass

                For TmpInt = 1 To UBound(_channelIds)

                    controlId = _channelIds(TmpInt)
                    ctrlWin = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                Next

                ' Temporary files are closed and the log disposed and released, so calling this a
                ' second time, or with no log, only resets the enable flag.
                If IsNothing(_owner.Log) = False Then

                    _owner.Log.CloseTemporaryFilesForStripChartLog()

                    _owner.Log.Dispose()

                    _owner.Log = Nothing

                End If

                MelriZaCommonModule.FormStates(_windowIndex).StatoLogEnable_StripChart = False

            End Sub


            ''' <summary>
            ''' Stops and disposes the timer started in CreateChart. Until then it keeps calling
            ''' UpdateLegendPadding every second.
            ''' </summary>
            Public Sub DisposeRefreshTimer()

                _refreshTimer.Stop()
                _refreshTimer.Dispose()

            End Sub

            ''' <summary>
            ''' Rebuilds _series and the chart's series from _channelIds, throwing away any existing
            ''' points. Each new line uses the channel's GraphColor, and when a legend exists, its
            ''' item at the same index is recoloured to match.
            ''' </summary>
            Private Sub CreateSeries()

                If CountActiveChannels() = 0 Then Exit Sub

                Dim I As Integer
                Dim controlId As Integer
                Dim found As Boolean

                If IsNothing(_series) = False Then
                    If _series.Count > 0 Then
                        _series.Clear()
                    End If
                End If

                Dim ctrlWin As CtrlWinClass

                _chart.Series.Clear()

                For I = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)

                    ctrlWin = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ChartRef As Integer = I - 1

                    ' The placeholder added here is replaced at the same index on the next line.
                    ' Adding it first keeps the list count equal to the index about to be set.
                    _series.Add(New ChannelSeries)

                    Dim InColor As Color = GetNETColorFromInt(ctrlWin.GraphColor)
                    _series(ChartRef) = New ChannelSeries With {
                        .Series = CreateLineSeries(InColor)
                    }

                    _chart.Series.Add(_series(ChartRef).Series)

                    ' The legend must hold at least as many items as there are series. FillLegend
                    ' builds them from the same _channelIds list.
                    If IsNothing(_legend) = False Then
                        CType(_legend.Data.Items(ChartRef), NLegendItemCellData).MarkFillStyle = New NColorFillStyle(InColor)
                    End If

                Next I

            End Sub

            '-------------------------------------------------------------------------------
            ' Presenta form in modalita' display stripchart multiplo
            '-------------------------------------------------------------------------------

            Public Sub ShowMultiTrackChart()

                ' Performs the same steps as ShowSingleTrackChart. The split into bands comes from
                ' Multiple_Track_Count, which callers set to the channel count before calling
                ' this.
                Dim ChartRef As Integer
                Dim found As Boolean

                If CountActiveChannels() = 0 Then Exit Sub

                '---------------------------------
                'crea series

                _legend.Visible = True

                If _snapshotMode = False Then
                    CreateSeries()
                End If

                Do While _chart.Axes.Count > 5
                    _chart.Axes.RemoveAt(_chart.Axes.Count - 1)
                Loop

                Dim LinearAxis As NCartesianAxis = CType(_chart.Axes(0), NCartesianAxis)

                Dim Linear As New NLinearScaleConfigurator

                '-----------------------------------------
                'LABELS & TITLES OF AXIS FONT SIZES
                '-------------------------------------------

                Linear = CType(LinearAxis.ScaleConfigurator, NLinearScaleConfigurator)
                Linear.LabelStyle.TextStyle = New NTextStyle(New System.Drawing.Font(Linear.LabelStyle.TextStyle.FontStyle.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor)))

                _chart.Axis(StandardAxis.PrimaryX).ScaleConfigurator = Linear

                For I As Integer = 1 To UBound(_channelIds)

                    Dim controlId As Integer = _channelIds(I)

                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    ChartRef = I - 1

                    _series(ChartRef).RightAxis = _chart.Axes.AddCustomAxis(AxisOrientation.Vertical, AxisDockZone.FrontRight)
                    _series(ChartRef).RightAxis.Visible = ((ctrlWin.RightAxisIsVisible Or MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count > 1))
                    _series(ChartRef).LeftAxis = _chart.Axes.AddCustomAxis(AxisOrientation.Vertical, AxisDockZone.FrontLeft)
                    _series(ChartRef).LeftAxis.Visible = ((ctrlWin.LeftAxisIsVisible Or MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count > 1))
                    _series(ChartRef).Series.DisplayOnAxis(StandardAxis.PrimaryY, False)
                    _series(ChartRef).Series.DisplayOnAxis(_series(ChartRef).RightAxis.AxisId, True)

                Next I

                ChartControl.Visible = True
                ChartControl.Refresh()

                ResizeChart()

            End Sub


            '*****************************************************************************
            '  Lays out the vertical axes of each track
            '*****************************************************************************

            Public Sub LayoutTracks(ByVal leftmarginVisible As Boolean, ByVal rightmarginVisible As Boolean)

                ' Margin flags are set only in single-track mode. ConfigureAxis receives them for
                ' both axes of every channel.
                Dim leftmargin As Boolean = False
                Dim rightMargin As Boolean = False

                Dim x1 As Single = 0
                Dim x2 As Single = 0

                ' The gap between tracks equals 15 pixels, expressed as a percentage of the chart
                ' height. For example, a height of 300 gives a gap of 5%. With 4 series, 85% is
                ' left, so each track spans 21.25%, and the tracks run 0–21.25, 26.25–47.5,
                ' 52.5–73.75 and 78.75–100.
                Dim trackGap As Single = CSng(100 * (15 / ChartControl.Height))
                Dim availableRange As Single = 100 - (trackGap * (_series.Count - 1))
                Dim trackRange As Single = availableRange / _series.Count

                ' In single-track mode every axis spans the whole height, 0 to 100 percent.
                If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1 Then

                    x1 = 0
                    x2 = 100
                    leftmargin = True
                    rightMargin = True
                End If

                Dim controlId As Integer
                Dim found As Boolean

                For I As Integer = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)

                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ChartRef As Integer = I - 1

                    Dim InColor As Color = GetNETColorFromInt(ctrlWin.GraphColor)

                    Dim rightAxis As Boolean = ctrlWin.RightAxisIsVisible
                    Dim leftAxis As Boolean = ctrlWin.LeftAxisIsVisible

                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count > 1 Then

                        If ChartRef = 0 Then
                            x1 = 0

                        Else
                            x1 = x2 + trackGap
                        End If

                        x2 = x1 + trackRange

                        ' Rounding can push the last track slightly past 100, so it is clamped.
                        If x2 > 100 Then
                            x2 = 100
                        End If

                    End If

                    Dim titolo As String

                    ' Axis titles are shown only in multi-track mode; in single-track mode the
                    ' legend identifies the channels.
                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1 Then
                        titolo = ""
                    Else
                        titolo = GetChannelTitle(ctrlWin)
                    End If

                    ' Both axes take the channel's cached limits. Each end stays fixed unless the
                    ' channel marks that end as automatic.
                    _series(ChartRef).RightAxis.View = New NRangeAxisView(New NRange1DD(ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled), Not ctrlWin.GraphAutomaticMinimum, Not ctrlWin.GraphAutomaticMaximum)
                    ConfigureAxis(_series(ChartRef).RightAxis, AxisDockZone.FrontRight, leftmargin, x1, x2, titolo, InColor, rightAxis, rightMargin)

                    ' In single-track mode each parameter is applied to the opposite axis:
                    ' leftmarginVisible to the right axis and rightmarginVisible to the left.
                    ' ChooseTrackLayout always passes the two as equal. In multi-track mode both
                    ' axes are always shown.
                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1 Then
                        _series(ChartRef).RightAxis.Visible = (leftmarginVisible And rightAxis)
                    Else
                        _series(ChartRef).RightAxis.Visible = True
                    End If

                    _series(ChartRef).LeftAxis.View = New NRangeAxisView(New NRange1DD(ctrlWin.Custom_TEXTCONTROL_LimMinimum_ING_scaled, ctrlWin.Custom_TEXTCONTROL_LimMaximum_ING_scaled), Not ctrlWin.GraphAutomaticMinimum, Not ctrlWin.GraphAutomaticMaximum)
                    ConfigureAxis(_series(ChartRef).LeftAxis, AxisDockZone.FrontLeft, leftmargin, x1, x2, titolo, InColor, leftAxis, rightMargin)

                    If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track_Count = 1 Then
                        _series(ChartRef).LeftAxis.Visible = (rightmarginVisible And leftAxis)
                    Else
                        _series(ChartRef).LeftAxis.Visible = True
                    End If

                Next I

            End Sub

            '*****************************************************************************
            '  Chooses whether the axes fit in the chart width
            '*****************************************************************************

            Public Sub ChooseTrackLayout()

                ' Multi-track always shows all axes, because each track needs its own scale.
                If MelriZaCommonModule.FormStates(_windowIndex).Multiple_Track = True Then

                    LayoutTracks(True, True)

                    Exit Sub
                End If

                Dim I As Integer
                Dim controlId As Integer
                Dim found As Boolean

                Dim visibleAxisCount As Integer = 0

                For I = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)

                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ChartRef As Integer = I - 1

                    If ctrlWin.LeftAxisIsVisible = True Then
                        visibleAxisCount = visibleAxisCount + 1
                    End If

                    If ctrlWin.RightAxisIsVisible = True Then
                        visibleAxisCount = visibleAxisCount + 1
                    End If

                Next

                ' Estimated width of the axes: 22 pixels plus 17 per visible axis, which must fit
                ' twice into the chart width. For example, 3 channels with both axes visible give
                ' 22 + 6 × 17 = 124, so the axes appear only if the chart is wider than 248
                ' pixels.
                Dim axesWidth As Integer = 22 + 17 * visibleAxisCount

                If axesWidth * 2 < ChartControl.Width Then

                    LayoutTracks(True, True)

                Else

                    LayoutTracks(False, False)

                End If

            End Sub


            ''' <summary>
            ''' Counts every updatable control in the window's cache, whatever its type. This count
            ''' decides the 12-channel limit and the number of multi-track bands.
            ''' </summary>
            Public Function CountActiveChannels() As Integer

                '------------------------------------------------------
                'Conteggia solo canali disponibili al controllo
                '------------------------------------------------------

                CountActiveChannels = 0

                For Each ctrlC As CtrlWinClass In MelriZaCommonModule.ControlCache(_windowIndex).Values

                    If ctrlC.CtrlAggiornabile = True Then
                        CountActiveChannels = CountActiveChannels + 1
                    End If

                Next

            End Function


            Public Sub ResizeChart()

                ' Runs only in the strip chart sub-mode, so panel resizes during normal display
                ' leave the hidden chart alone.
                If MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione <> MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then Exit Sub

                ChartControl.Top = _owner.ContentPanel.RollToolBar_R.Height
                ChartControl.Left = 0
                ChartControl.Width = _owner.ContentPanel.ClientSize.Width
                ' The chart sits under the toolbar and fills the panel width. Its height leaves
                ' room for the toolbar plus 25 pixels at the bottom.
                ChartControl.Height = _owner.ContentPanel.Height - _owner.ContentPanel.RollToolBar_R.Height - 25

                ChartControl.Refresh()

                ' The track layout runs after the size is set, because ChooseTrackLayout and
                ' LayoutTracks read ChartControl.Width and Height.
                ChooseTrackLayout()

            End Sub

            '*****************************************************************************
            ' Aggiorna i controlli delegati alla visualizzazione dei dati
            '*****************************************************************************

            Public Sub AppendDataPoints()

                ' Nothing is added while paused, before the chart is activated, or when no series
                ' exist.
                If _snapshotMode = True Then Exit Sub

                If _stripChartActive = False Then Exit Sub

                If IsNothing(_series) = True Then Exit Sub

                If _series.Count = 0 Then Exit Sub

                '==================================================================
                ' GET TIME LAPSE FROM SCREEN FORM ACTIVATION
                '==================================================================
                Dim currentTick As Long
                ' TickCount is in milliseconds; it is divided by 1000 below.
                currentTick = My.Computer.Clock.TickCount

                Dim Rott_Main_Time As Double
                ' X values are seconds since the reference tick ScreenActivationTick. A tick difference of
                ' 12500 gives 12.5, and with a 64 s interval the view then runs from -51.5 to
                ' 12.5.
                Rott_Main_Time = (currentTick - MelriZaCommonModule.ScreenActivationTick) / 1000

                ' Set the visible range
                Dim ChartIndex As Integer

                ChartIndex = 0

                ChartControl.Charts(ChartIndex).Axis(StandardAxis.PrimaryX).View = New NRangeAxisView(New NRange1DD(Rott_Main_Time - MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval, Rott_Main_Time), True, True)

                Dim controlId As Integer
                Dim found As Boolean
                '---------------------------------
                'Scrive dentro i controlli il dato campionato

                For channelIndex As Integer = 1 To UBound(_channelIds)

                    controlId = _channelIds(channelIndex)

                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ChartRef As Integer = channelIndex - 1

                    Dim TmpStr As String = GetChannelTitle(ctrlWin)

                    ' Controls without a base database name are skipped completely: no point is
                    ' added and their legend text is left unchanged.
                    If ctrlWin.DbMisBasePuro_get() <> "" Then

                        ' When the control cannot communicate with device 0, its legend shows "=#"
                        ' in place of a value and no point is added for that pass.
                        If ctrlWin.CanCommunicate(AppContext.AppContext.Devices(0)) Then

                            Dim sampleValue As Double = ctrlWin.Dato_ING_Scaled

                            ' The legend item at the series' index is rewritten as "title=value"
                            ' in the control's custom format, so the legend works as a live
                            ' readout.
                            CType(CType(_legend.Data.Items(ChartRef), NLegendItemCellData), NLegendTextCellData).Text = TmpStr & "=" & NUM_to_STRINGA_formato(sampleValue, ctrlWin.CustomFormat)

                            With ChartControl.Charts(ChartIndex)

                                ' The point's X is seconds since the reference tick and its Y is
                                ' the engineering value. The channel's own right axis, set to its
                                ' limits, positions it vertically.
                                Dim point As New NDataPoint(Rott_Main_Time, sampleValue)

                                DirectCast(.Series(ChartRef), NLineSeries).AddDataPoint(point)

                                ' The oldest points are removed until the first X is no older than
                                ' the interval plus half a second. With interval 64 and time 100,
                                ' points before 35.5 go. The point just added always satisfies the
                                ' test, so the loop stops before the series is empty.
                                Do Until CType(CType(DirectCast(.Series(ChartRef), NLineSeries).XValues, NDataSeries(Of Double))(0), Double) >= Rott_Main_Time - MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval - 0.5
                                    DirectCast(.Series(ChartRef), NLineSeries).RemoveDataPointAt(0)
                                Loop

                            End With

                        Else

                            CType(CType(_legend.Data.Items(ChartRef), NLegendItemCellData), NLegendTextCellData).Text = TmpStr & "=#"
                        End If

                    End If

                Next

                ChartControl.Refresh()

                _lastUpdate = DateTime.Now

            End Sub


            Public Sub ClearSeries()

                ' Empties both the chart's series and the _series list, so the two stay in step.
                _chart.Series.Clear()
                If IsNothing(_series) = False Then
                    _series.Clear()
                End If

            End Sub


            Public Sub ResetTimeWindow()

                Dim scale1 As Double = MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval

                Dim viewBegin As Double = -scale1
                Dim viewEnd As Double = 0

            End Sub

            ''' <summary>The time axis shows the last interval of the window up to elapsedSeconds since the strip charts started.</summary>
            Public Sub UpdateTimeAxis(ByVal elapsedSeconds As Double)
                ' For example, 100 elapsed seconds with a 64-second interval gives a view from 36
                ' to 100.
                Dim interval As Double = MelriZaCommonModule.FormStates(_windowIndex).ChartSecondInterval
                ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).View = New NRangeAxisView(New NRange1DD(elapsedSeconds - interval, elapsedSeconds), True, True)
            End Sub

            ''' <summary>Legend mode 0 shows the chart without its legend; any other mode shows it.</summary>
            Public Sub SetLegendMode(ByVal mode As Integer)
                If _legend IsNot Nothing Then _legend.Visible = (mode <> 0)
            End Sub

            Public Sub EmptyHook()

            End Sub


            ''' <summary>
            ''' Grows a non-minimized child form to at least 350 by 350, shows the toolbar, then
            ''' lays out the chart and refreshes the owner's calibration graphs.
            ''' </summary>
            Public Sub EnforceMinimumSize()

                If IsNothing(_owner.ChildForm) = False Then
                    If ActiveWindowProvider.IsMetroStyle = False Then
                        With DirectCast(_owner.ChildForm, MelriZa.ChildForm_NATIVE)
                            If .WindowState <> FormWindowState.Minimized Then

                                If .Height < 350 Then .Height = 350
                                If .Width < 350 Then .Width = 350
                            End If
                        End With
                    Else
                        With DirectCast(_owner.ChildForm, MelriZa.ChildForm_METRO)
                            If .WindowState <> FormWindowState.Minimized Then

                                If .Height < 350 Then .Height = 350
                                If .Width < 350 Then .Width = 350
                            End If
                        End With
                    End If

                End If

                _owner.ContentPanel.RollToolBar_R.Visible = True

                ResizeChart()

                _owner.RefreshCalibrationGraphs()

            End Sub


            Public Sub SetCursorPosition(ByVal value As Double)

                ' The X view begins and ends at the same value, with both ends fixed.
                ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).View = New NRangeAxisView(New NRange1DD(value, value), True, True)

            End Sub

            ''' <summary>
            ''' Always returns 0.
            ''' </summary>
            Public Function GetDefaultIndex() As Integer
                Return 0
            End Function

            Public Sub OnIndexChanged(ByVal value As Integer)

            End Sub


            ''' <summary>
            ''' Toggles the mode. In the strip chart sub-mode it exits; in plain display mode it
            ''' enters, passing leftmarginVisible as showMessages and rightMarginVisible as the
            ''' multi-track flag. Any other sub-mode only sets the Modified flag.
            ''' </summary>
            Public Sub RefreshModeDisplay(ByVal leftmarginVisible As Boolean, Optional ByVal rightMarginVisible As Boolean = False)

                Select Case MelriZaCommonModule.FormStates(_windowIndex).Sottomodalita_comunicazione

                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                        ExitStripChartMode(False)

                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                        EnterDisplayMode(leftmarginVisible, rightMarginVisible)

                End Select

                MelriZaCommonModule.ItemControllers(_windowIndex).Modified = True

            End Sub


            ''' <summary>
            ''' Types 2 and 11 use CustomTitle; every other type gets an empty title.
            ''' </summary>
            Public Function GetChannelTitle(ByVal ctrlWin As CtrlWinClass) As String

                Dim title As String = ""

                With ctrlWin

                    Select Case .tipo
                        Case 2 'TEXTCONTROL

                            title = .CustomTitle

                        Case 11 'numerictext

                            title = .CustomTitle

                    End Select

                End With

                Return title

            End Function


            Public Sub New(ByVal owner As DisplayEditor.DisplayController)

                ' CreateChart runs before _windowIndex is assigned. It uses only
                ' _owner.ContentPanel, so that order is sufficient.
                MyBase.New()

                _owner = owner

                CreateChart()

                _windowIndex = _owner.FormIndex

                _channelBounds = New ChannelBounds(12) {}

                ' A single element gives UBound 0, so every channel loop is a no-op until
                ' RefreshChannels builds the real list.
                ReDim _channelIds(0)

            End Sub

            '-------------------------------------------------------------------------
            '   ChartInit
            '-------------------------------------------------------------------------

            Public Sub CreateChart()

                Dim sheet As NStyleSheet

                ' The control starts hidden and undocked. EnterDisplayMode shows it and
                ' ResizeChart sizes it. InputKeys lists the arrow and plus/minus keys that
                ' OnChartPreviewKeyDown handles.
                ChartControl = New NChartControl() With {
                    .Dock = System.Windows.Forms.DockStyle.None,
                    .Visible = False,
                    .InputKeys = New Keys() {Keys.Left, Keys.Right, Keys.Oemplus, Keys.Add, Keys.OemMinus, Keys.OemMinus, Keys.Subtract}
                }

                '-------------------------------------------------------------
                '  MODALITA' STRIP CHART
                '-------------------------------------------------------------

                _owner.ContentPanel.Controls.Add(ChartControl)
                ChartControl.Panels.Clear()

                _chart = New NCartesianChart

                sheet = NStyleSheet.CreatePredefinedStyleSheet(CType(20, PredefinedStyleSheet))

                ' The cartesian chart becomes the control's only panel, with no label or legend.
                ' CreateLegendPanel adds the legend later.
                ConfigureChartPanels(_chart, Nothing, Nothing)

                AddHandler ChartControl.MouseDown, AddressOf OnChartMouseDown

                AddHandler ChartControl.PreviewKeyDown, AddressOf OnChartPreviewKeyDown

                AddHandler ChartControl.Layout, AddressOf OnChartLayout

                ' The timer runs from construction onward regardless of mode. UpdateLegendPadding
                ' returns at once outside the strip chart sub-mode.
                _refreshTimer = New System.Windows.Forms.Timer()
                'Ogni secondo
                AddHandler _refreshTimer.Tick, AddressOf OnRefreshTimerTick
                _refreshTimer.Interval = 1000

                _refreshTimer.Enabled = True

            End Sub

            Public Sub OnChartLayout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs)

                ' Every layout pass of the control rechecks the legend padding, so resizing the
                ' window keeps room for the legend.
                UpdateLegendPadding()

            End Sub


            '------------------------------------------------------------------------------------------
            ' Keyboard navigation of the cursor and zoom in snapshot mode
            '------------------------------------------------------------------------------------------

            Public Sub OnChartPreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs)

                ' Every key acts only in snapshot mode. Series 0's X values stand for the
                ' positions of all channels.
                Select Case (e.KeyCode)

                    Case Keys.Left

                        If _snapshotMode = True Then
                            ' Left stops at index 1, so keys never move the cursor onto point 0.
                            If _selectedPointIndex > 1 Then
                                _selectedPointIndex -= 1
                                Dim ValueXU As Single = CSng(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(_selectedPointIndex))

                                HighlightPoints(_selectedPointIndex, ValueXU)
                            End If
                        End If

                        Exit Select


                    Case Keys.Right

                        If _snapshotMode = True Then

                            ' Right stops at Count - 2. With 10 points the cursor can move up to
                            ' index 8.
                            If _selectedPointIndex < (CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double)).Count - 1) - 1 Then

                                _selectedPointIndex += 1
                                Dim ValueXU As Single = CSng(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(_selectedPointIndex))
                                HighlightPoints(_selectedPointIndex, ValueXU)
                            End If
                        End If

                        Exit Select

                    ' Both the main-keyboard plus and the keypad plus zoom in; both minus keys
                    ' zoom out.
                    Case Keys.Oemplus

                        If _snapshotMode = True Then
                            ZoomIn()
                        End If

                        Exit Select

                    Case Keys.Add

                        If _snapshotMode = True Then
                            ZoomIn()
                        End If

                        Exit Select

                    Case Keys.OemMinus

                        If _snapshotMode = True Then
                            ZoomOut()
                        End If

                        Exit Select


                    Case Keys.Subtract

                        If _snapshotMode = True Then
                            ZoomOut()
                        End If

                        Exit Select

                End Select

            End Sub


            '------------------------------------------------------------------------------------------
            ' Gestione evento associato a mouse down event
            '------------------------------------------------------------------------------------------
            Public Sub OnChartMouseDown(ByVal b As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

                ' Right-click coordinates are shifted by the chart's location so that the owner's
                ' context menu appears where the user clicked on the panel.
                If (e.Button = System.Windows.Forms.MouseButtons.Right) Then
                    Dim newargs As MouseEventArgs = New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, (e.X + ChartControl.Location.X), (e.Y + ChartControl.Location.Y), e.Delta)
                    _owner.OnRightClick(b, newargs)
                    Return
                ElseIf (e.Button = System.Windows.Forms.MouseButtons.Left) Then
                    ' Left clicks pick a point only while paused, because the data is still moving
                    ' while live.
                    If _snapshotMode = True Then
                        '--------------------------------------------------
                        'Ciclo pulsante sinistro mouse su area grafico
                        '--------------------------------------------------
                        SelectPointAt(e.X, e.Y)
                    End If
                End If
            End Sub

            '------------------------------------------------------------------------------------------
            '  Moves the cursor to a value on the X axis
            '------------------------------------------------------------------------------------------

            Public Sub MoveCursorToValue(ByVal value1 As Single)

                ' Obtain the value model coordinate
                Dim modelValue As New NVector3DF()

                ' The X value goes from scale to model to client coordinates. The model Y is left
                ' at 0, and SelectPointAt then hit-tests at the resulting client point.
                modelValue.X = CSng(_chart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, CDbl(value1)))

                ' Transform the value model coordinate to a client coordinate.
                Dim clientPoint As New NVector3DF()
                _chart.TransformModelToClient(ChartControl.View.Context, modelValue, clientPoint)

                Dim mausex As Integer
                Dim mausey As Integer

                mausex = CType(clientPoint.X, Integer)
                mausey = CType(clientPoint.Y, Integer)

                SelectPointAt(mausex, mausey)

            End Sub
            '------------------------------------------------------------------------------------------
            '  Selects the data point under a client position
            '------------------------------------------------------------------------------------------

            Public Sub SelectPointAt(ByVal mausex As Integer, ByVal mausey As Integer)

                Dim pointIndex As Integer
                Dim xValue As Double

                ' Synthetic left-click arguments let CheckPointAt handle keyboard and cursor moves
                ' the same way as real clicks.
                Dim clickArgs As New MouseEventArgs(MouseButtons.Left, 1, mausex, mausey, 0)

                ' On a hit, the index is stored and the values are shown; on a miss, only the
                ' point labels are cleared, and the cursor and legend keep their last values.
                If CheckPointAt(clickArgs, ChartControl.HitTest(clickArgs.X, clickArgs.Y), pointIndex, xValue) = True Then

                    _selectedPointIndex = pointIndex
                    HighlightPoints(pointIndex, xValue)

                Else

                    ClearDataLabels()

                End If

            End Sub


            '------------------------------------------------------------------------------------------
            '  Removes highlight from points
            '------------------------------------------------------------------------------------------

            Public Sub ClearDataLabels()

                ' Removes per-point label styles from every series on the chart.
                For seriesIndex As Integer = 0 To ChartControl.Charts(0).Series.Count - 1
                    DirectCast(ChartControl.Charts(0).Series(seriesIndex), NLineSeries).DataLabelStyles.Clear()
                Next seriesIndex

            End Sub

            '------------------------------------------------------------------------------------------
            '  Highlights points and shows their values in the legend
            '------------------------------------------------------------------------------------------

            Private Sub HighlightPoints(ByVal pointIndex As Integer, ByVal xValue As Double)

                ' Remove highlight from all data points
                ClearDataLabels()

                ' Sync up the line position with data point position
                Dim line As NAxisConstLine = ChartControl.Charts(0).Axis(StandardAxis.PrimaryX).ConstLines(0)
                ' Moves the cursor line to the selected X so that it matches the values shown in
                ' the legend.
                line.Value = xValue

                Dim I As Integer
                Dim controlId As Integer
                Dim found As Boolean

                For I = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)
                    Dim ctrlWin As CtrlWinClass = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ccolorFromInt As Color = GetNETColorFromInt(ctrlWin.GraphColor)

                    Dim ChartRef As Integer = I - 1

                    ' The first crossing of each channel's line with the cursor X gives the value
                    ' shown in the legend. A channel with no crossing keeps its previous text.
                    Dim intersections As List(Of Double) = DirectCast(ChartControl.Charts(0).Series(ChartRef), NLineSeries).IntersectWithXValue(xValue)

                    If intersections.Count > 0 Then
                        Dim legendText As String = GetChannelTitle(ctrlWin) & "=" & NUM_to_STRINGA_formato(intersections(0), ctrlWin.CustomFormat)

                        CType(CType(_legend.Data.Items(ChartRef), NLegendItemCellData), NLegendTextCellData).Text = legendText

                    End If
                Next

                ChartControl.Refresh()
            End Sub
            ''' <summary>
            ''' A negative percent darkens each component by multiplying it by 1 + percent; a
            ''' positive percent moves it toward 255. Alpha is kept. For example, (200, 100, 0) at
            ''' -0.25 becomes (150, 75, 0), and at 0.5 becomes (228, 178, 128). Percent should stay
            ''' between -1 and 1, because outside that range the components leave 0–255 and
            ''' Color.FromArgb raises ArgumentException.
            ''' </summary>
            Public Shared Function ShadeColor(ByVal b As Color, ByVal percent As Single) As Color

                Dim decrement As Boolean = ((percent < 0))
                Dim r As Single = b.R
                Dim g As Single = b.G
                Dim bColor As Single = b.B

                If decrement Then
                    percent = (1 + percent)
                    r *= percent
                    g *= percent
                    bColor *= percent
                Else
                    r = (((255 - r) * percent) + r)
                    g = (((255 - g) * percent) + g)
                    bColor = (((255 - bColor) * percent) + bColor)
                End If

                Return Color.FromArgb(b.A, CType(r, Integer), CType(g, Integer), CType(bColor, Integer))

            End Function

            ''' <summary>
            ''' Returns True with a point index and X value when the click can be tied to a point of
            ''' series 0. On a direct data-point hit, the nearer of the hit point and the next one
            ''' is chosen, and its own X is returned. Elsewhere, the click X is converted to an axis
            ''' value and the point nearest by X is chosen, but the returned X is the click's value.
            ''' An empty series returns False.
            ''' </summary>
            Private Function CheckPointAt(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult, ByRef pointIndex As Integer, ByRef xValue As Double) As Boolean

                Dim nearestIndex As Integer

                Dim RisSottto As Boolean = False

                Dim elementCode As Integer = Fix(CInt(hitTestResult.ChartElement))

                ' Defaults for the no-hit case, which SelectPointAt treats as a miss.
                pointIndex = -1
                xValue = 0

                Select Case hitTestResult.ChartElement

                    Case ChartElement.DataPoint

                        Dim nearestX As Double

                        FindNearestDataPoint(e, hitTestResult, nearestIndex)

                        nearestX = CDbl(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(nearestIndex))

                        ' Find a data point close to the mouse cursor
                        For I As Integer = 0 To DirectCast(ChartControl.Charts(0).Series(0), NLineSeries).GetDataPointCount - 1

                            ' The first index whose X lies within 0.01 of the chosen point's X is
                            ' taken, so duplicate X values resolve to the earliest one.
                            If Math.Abs(CDbl(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(I)) - nearestX) < 0.01 Then

                                pointIndex = I
                                xValue = nearestX
                                RisSottto = True
                                Exit For

                            End If

                        Next I

                    Case Else

                        Dim minDistance As Double = [Double].MaxValue

                        ' Convert pixel X coordinate to an X axis value coordinate
                        Dim clientPoint As New NVector3DF()
                        Dim modelPoint As New NVector3DF()

                        clientPoint.X = e.X
                        _chart.TransformClientToModel(ChartControl.View.Context, clientPoint, modelPoint)

                        Dim scaleX As Double = _chart.Axis(StandardAxis.PrimaryX).TransformModelToScale(modelPoint.X, False)

                        ' Find the closest point to the cursor
                        For candidateIndex As Integer = 0 To DirectCast(ChartControl.Charts(0).Series(0), NLineSeries).GetDataPointCount - 1

                            ' The strict comparison keeps the earlier point when two are equally
                            ' close.
                            If Math.Abs(CDbl(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(candidateIndex)) - scaleX) < minDistance Then

                                minDistance = Math.Abs(CDbl(CType(CType(ChartControl.Charts(0).Series(0), NLineSeries).XValues, NDataSeries(Of Double))(candidateIndex)) - scaleX)
                                pointIndex = candidateIndex
                                xValue = scaleX
                                RisSottto = True

                            End If

                        Next candidateIndex

                End Select

                Return RisSottto

            End Function


            ''' <summary>
            ''' n starts as the hit-test index and may move to the next point if that one is closer
            ''' to the click in client pixels. When the hit point is the last one, the method
            ''' returns at once with the hit index.
            ''' </summary>
            Public Sub FindNearestDataPoint(ByVal e As MouseEventArgs, ByVal hitTestResult As NHitTestResult, ByRef n As Integer)

                Dim chartIndex As Integer = 0

                Dim targetChart As NChart = ChartControl.Charts(chartIndex)
                Dim lineSeries As NLineSeries = DirectCast(targetChart.Series(0), NLineSeries)
                Dim pointCount As Integer = lineSeries.GetDataPointCount()

                Dim unusedPoint As NPointF = New NPointF()
                Dim scalePoint As NVector3DF = New NVector3DF()
                Dim modelPoint As NVector3DF = New NVector3DF()
                Dim clientPoint As NVector3DF = New NVector3DF()

                ' store series point index (0 - (PointCount - 1)).
                n = hitTestResult.DataPointIndex

                Dim candidates(1) As NPointF

                candidates(0).X = CSng(CType(DirectCast(targetChart.Series(0), NLineSeries).XValues, NDataSeries(Of Double))(hitTestResult.DataPointIndex))

                If hitTestResult.DataPointIndex < pointCount - 1 Then
                    candidates(1).X = CSng(CType(DirectCast(targetChart.Series(0), NLineSeries).XValues, NDataSeries(Of Double))(hitTestResult.DataPointIndex + 1))
                Else
                    Return
                End If

                Dim minDistance As Double = [Double].MaxValue
                Dim candidateIndex As Integer = 0

                Do

                    scalePoint.X = candidates(candidateIndex).X
                    scalePoint.Y = 0
                    scalePoint.Z = 0

                    ' Convert the value to a client point to measure the distance from the click
                    modelPoint.X = targetChart.Axis(StandardAxis.PrimaryX).TransformScaleToModel(False, CType(scalePoint.X, Double))
                    modelPoint.Y = targetChart.Axis(StandardAxis.PrimaryY).TransformScaleToModel(False, CType(scalePoint.Y, Double))
                    ' The model Y is forced to 0 for both candidates, so the vertical term of the
                    ' distance is the same for each in a 2D chart, and the comparison comes down
                    ' to horizontal distance.
                    modelPoint.Y = 0
                    If targetChart.TransformModelToClient(ChartControl.View.Context, modelPoint, clientPoint) <> False Then
                        ' Get the distance from the current point to the clicking point on the screen
                        Dim distance As Double = Math.Sqrt(Math.Pow(clientPoint.X - e.X, 2) + Math.Pow(clientPoint.Y - e.Y, 2))

                        If distance < minDistance Then
                            ' Closer point found
                            minDistance = CInt(distance)
                            n = hitTestResult.DataPointIndex + candidateIndex

                        End If

                    End If

                    ' Exactly two candidates are checked: the hit point (offset 0) and the next
                    ' point (offset 1).
                    candidateIndex += 1
                Loop While candidateIndex <= 1

            End Sub


            ''' <summary>
            ''' Builds a fresh linear scale configurator on each call: a ruler, labels, ticks and
            ''' title all in the channel colour, with labels and title turned 90 degrees. The axis
            ''' is then anchored to its dock zone within the band from minPercent to maxpercent.
            ''' Both branches of marginVisible apply identical title settings, so that flag does not
            ''' change the outcome.
            ''' </summary>
            Private Sub ConfigureAxis(ByVal axis As NAxis, ByVal zone As AxisDockZone, ByVal currVisible As Boolean, ByVal minPercent As Single, ByVal maxpercent As Single, ByVal axisTitle As String, ByVal inColor As Color, ByVal visible As Boolean, ByVal marginVisible As Boolean)

                Dim assi As New NLinearScaleConfigurator

                assi.MajorGridStyle.SetShowAtWall(ChartWallType.Back, True)

                assi.RulerStyle.BorderStyle = New NStrokeStyle(3, inColor)

                '-----------------------------------------
                'LABELS & TITLES OF AXIS FONT SIZES
                '-------------------------------------------

                assi.LabelStyle.TextStyle = New NTextStyle(New Font("Arial", GetCustomFontSize(MelriZaCommonModule.ZoomFactor)), inColor)

                assi.LabelStyle.Angle = New NScaleLabelAngle(90)
                assi.LabelStyle.Offset = New NLength(-1)
                '----------------------------------------------------

                assi.Title.Text = axisTitle

                assi.Title.TextStyle = New NTextStyle(New Font("Arial", GetCustomFontSize(MelriZaCommonModule.ZoomFactor)), inColor)

                If marginVisible = True Then
                    assi.Title.Angle = New NScaleLabelAngle(90)
                    assi.Title.RulerAlignment = Nevron.HorzAlign.Left
                    assi.Title.RulerOffset = New NLength(0)
                    assi.Title.Offset = New NLength(-1)
                Else
                    ' title in main range
                    '-------------------------------------------------
                    assi.Title.Angle = New NScaleLabelAngle(90)
                    assi.Title.RulerAlignment = Nevron.HorzAlign.Left
                    assi.Title.RulerOffset = New NLength(0)
                    assi.Title.Offset = New NLength(-1)

                End If

                assi.OuterMajorTickStyle.LineStyle.Color = inColor
                assi.InnerMajorTickStyle.LineStyle.Color = inColor

                axis.ScaleConfigurator = assi

                'Set inside anchor
                '------------------
                Dim axisAnchor As NDockAxisAnchor = New NDockAxisAnchor(zone, currVisible)

                axisAnchor.BeforeSpace = New NLength(0, NGraphicsUnit.Point)
                axisAnchor.AfterSpace = New NLength(1, NGraphicsUnit.Point)

                ' The band percentages place the axis within the chart height. For example, 26.25
                ' to 47.5 puts it in the second of four tracks.
                axisAnchor.BeginPercent = minPercent

                axisAnchor.EndPercent = maxpercent

                axis.Anchor = axisAnchor

                axis.Visible = visible

            End Sub


            '-------------------------------------------------------------------------------
            '   Creates a line series for one channel
            '-------------------------------------------------------------------------------

            Private Function CreateLineSeries(ByVal lineColor As Color) As NLineSeries

                ' Point labels are hidden. Each series is drawn as a 2-pixel solid line in the
                ' channel colour.
                Dim pnewLinea As New NLineSeries

                ' Specify the ring capacity
                pnewLinea.Values.Capacity = _seriesCapacity * 1
                pnewLinea.XValues.Capacity = _seriesCapacity * 1

                '------------------------------
                'seleziona etichette di punto
                '----------------------------------------------------

                pnewLinea.DataLabelStyle.Visible = False

                pnewLinea.MultiLineMode = MultiLineMode.Series

                pnewLinea.LineSegmentShape = LineSegmentShape.Line

                pnewLinea.BorderStyle.Color = lineColor
                pnewLinea.BorderStyle.Width = New NLength(2, NGraphicsUnit.Pixel)

                pnewLinea.BorderStyle.Pattern = LinePattern.Solid

                ' X values must be honoured because the points carry elapsed seconds, not evenly
                ' spaced indices.
                pnewLinea.UseXValues = True

                Return pnewLinea

            End Function

            ''' <summary>
            ''' Clears the control's panels, then adds an optional top label and the chart, filling
            ''' the panel with zero dock margins and padding. A chart with no bounds mode set gets
            ''' Fit when it is a 2D cartesian chart and Stretch otherwise.
            ''' </summary>
            Friend Sub ConfigureChartPanels(ByVal whichChart As NChart, ByVal legendaChart As NLabel, ByVal chartLegend As NLegend)

                ChartControl.Panels.Clear()

                If IsNothing(legendaChart) = False Then

                    ChartControl.Panels.Add(legendaChart)

                    legendaChart.DockMode = PanelDockMode.Top
                    legendaChart.Padding = New NMarginsL(5, 8, 5, 4)

                End If

                If IsNothing(whichChart) = False Then

                    ChartControl.Panels.Add(whichChart)

                    'Verifica se tipo chart diverso da Cartesian
                    '------------------------------------------------
                    If whichChart.BoundsMode = BoundsMode.None Then
                        If whichChart.Enable3D = True OrElse Not (TypeOf whichChart Is NCartesianChart) Then
                            whichChart.BoundsMode = BoundsMode.Stretch
                        Else
                            whichChart.BoundsMode = BoundsMode.Fit
                        End If
                    End If

                    whichChart.DockMode = PanelDockMode.Fill
                    whichChart.DockMargins = New NMarginsL(New NLength(0), New NLength(0), New NLength(0), New NLength(0))
                    whichChart.Padding = New NMarginsL(New NLength(0), New NLength(0), New NLength(0), New NLength(0))
                    whichChart.Margins = New NMarginsL(New NLength(2), New NLength(2), New NLength(2), New NLength(2))
                End If

            End Sub

            ''' <summary>
            ''' Removes the first NLegend found among each top-level panel's children and clears
            ''' _legend. The inner loop ends right after Remove, so it never continues over a
            ''' collection it has just changed.
            ''' </summary>
            Private Sub RemoveLegend()

                For Each child As NDockPanel In ChartControl.Panels

                    For Each panel As NDockPanel In child.ChildPanels
                        If TypeOf panel Is NLegend Then

                            child.ChildPanels.Remove(panel)
                            _legend = Nothing

                            Exit For

                        End If

                    Next

                Next

            End Sub

            ''' <summary>
            ''' Adds a new fill panel that positions its children inside its content bounds, fills
            ''' it with the legend, then reserves padding for the legend on its dock side.
            ''' </summary>
            Private Sub CreateLegendPanel()

                '---
                'Creazione Legenda
                '----------------------

                _legendPanel = New NDockPanel()
                _legendPanel.DockMode = PanelDockMode.Fill
                _legendPanel.Margins = New NMarginsL(0, 0, 0, 0)
                _legendPanel.PositionChildPanelsInContentBounds = True

                ChartControl.Panels.Add(_legendPanel)

                FillLegend(_legendPanel)

                UpdateLegendPadding()

            End Sub


            Private Sub FillLegend(ByVal pnlLegend As NDockPanel)

                ' One legend item per _channelIds entry, in the same order, so item k belongs to
                ' series k. Each item carries a rectangle mark in the channel colour and the main
                ' form's font family, sized by the zoom factor.
                _legend = CreateLegend(pnlLegend, "")
                _legend.Data.Items.Clear()

                Dim I As Integer
                Dim Stringa As String
                Dim controlId As Integer
                Dim found As Boolean

                Dim ctrlWin As CtrlWinClass

                For I = 1 To UBound(_channelIds)

                    controlId = _channelIds(I)

                    ctrlWin = CalibrationTools.FindControlById(CShort(_windowIndex), controlId, found)

                    Dim ColorFromInt As Color = GetNETColorFromInt(ctrlWin.GraphColor)

                    Stringa = GetChannelTitle(ctrlWin)

                    Dim item As NLegendItemCellData = New NLegendItemCellData

                    With item
                        .Text = Stringa
                        .MarkShape = LegendMarkShape.Rectangle
                        .MarkFillStyle = New NColorFillStyle(ColorFromInt)
                        .TextStyle.FontStyle = New NFontStyle(AppContext.AppContext.MainForm.Font.FontFamily.Name, GetCustomFontSize(MelriZaCommonModule.ZoomFactor))

                    End With

                    _legend.Data.Items.Add(item)

                Next
            End Sub

            ''' <summary>
            ''' Manual mode means the legend shows only the items added to it. The dock side comes
            ''' from FormStates; top and bottom wrap horizontally, while left, right and unknown
            ''' sides use ColsOnly.
            ''' </summary>
            Private Function CreateLegend(ByVal ilchartLegendg As NDockPanel, ByVal ilchartLegendTitolo As String) As NLegend

                Dim whichLegend As New NLegend()

                ' Add text to the legend header
                whichLegend.Header.Text = ilchartLegendTitolo
                whichLegend.Mode = LegendMode.Manual
                whichLegend.DockMode = CType(MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode, PanelDockMode)

                Select Case MelriZaCommonModule.FormStates(_windowIndex).ChartLegendDockMode

                    Case PanelDockMode.Bottom, PanelDockMode.Top
                        whichLegend.Data.ExpandMode = LegendExpandMode.HorzWrap

                    Case PanelDockMode.Left, PanelDockMode.Right
                        whichLegend.Data.ExpandMode = LegendExpandMode.ColsOnly

                    Case Else
                        whichLegend.Data.ExpandMode = LegendExpandMode.ColsOnly

                End Select

                whichLegend.Margins = New NMarginsL(0, 0, 0, 0)

                ' Add the legend to the chart panel children panels
                ilchartLegendg.ChildPanels.Add(whichLegend)
                Return whichLegend

            End Function


            Public Sub OnRefreshTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)

                ' The legend's size can change as AppendDataPoints rewrites its value texts, so
                ' the padding is rechecked every second.
                UpdateLegendPadding()

            End Sub

        End Class

#End Region

    End Module
End Namespace
