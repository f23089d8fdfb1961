' Manages one display page that is shown either as a standalone child form or as a docked tab
' page. Almost every member first checks ChildForm: when it is set, the code casts it to
' ChildForm_NATIVE or ChildForm_METRO according to ActiveWindowProvider.IsMetroStyle; otherwise it
' works through ContentPanel, _fallbackScreen and the DotNetBar tab containers. FormIndex is the
' shared key into MelriZaCommonModule.FormStates, ItemControllers, ControlCache and
' AppContext.ChildForms. PlaceAndShow sizes, shows and wires the host, and DetachHandlers removes
' the handlers. The other members keep the window state in step with the page: icon, visibility,
' enabled state, the dirty marker in the caption, the status-strip writer icon, selection colour
' and error tooltips.
Imports MelriZa

Namespace DisplayEditor
Partial Friend Class DisplayController
    ''' <summary>
    ''' Used by ApplyIcon to find the tab container through FindPageByKey, and by ResolveKind, where
    ''' Nothing and "" count the same.
    ''' </summary>
    Public PageKey As String
    ''' <summary>
    ''' Applied by ApplyIcon either to the form at AppContext.ChildForms(FormIndex) or to the page's
    ''' dock item.
    ''' </summary>
    Public WindowIcon As Icon

    ''' <summary>
    ''' Backing field of Modified. Each write through Modified is also copied into
    ''' FormStates(FormIndex).StatoDatiModificati.
    ''' </summary>
    Dim _hasPendingRedraw As Boolean
    ''' <summary>
    ''' The Shown setter writes this in every mode, but the getter returns it only in tab-page mode,
    ''' where there is no form Visible flag to read.
    ''' </summary>
    Dim _fallbackVisible As Boolean

    'ContentPanel rappresenta il riferimento alla form collocata all'interno della child
    ''' <summary>
    ''' If this is Nothing the content is shown in ChildForm, otherwise it is shown in a tab page.
    ''' </summary>
    Dim _fallbackScreen As ScreenContent        'se nothing allora si visualizza form di ChildForm in caso contrario form in pagine tab (generata in avvio)

    'ChildForm rappresenta il riferimento alla child form

    Dim _closeButton As Button

    ''' <summary>
    ''' Raised by CloseWindow with the Document bar holding this page; closing the tab is left to
    ''' the handlers.
    ''' </summary>
    Public Event BarCloseRequested As BarCallback

    ''' <summary>
    ''' Emptied by OnScrollValueChanged before the selection is refreshed, so it must be non-Nothing
    ''' by then.
    ''' </summary>
    Public PendingItems As System.Collections.Generic.List(Of SelectionEntry)

    ''' <summary>
    ''' Coordinates are divided by the scale factors and rounded with CInt, which rounds halves to
    ''' even: x = 301 with ScaleX = 2 gives 150.5, so Left = 150. With applyBounds False the current
    ''' bounds stay, and with hidden True the form stays invisible.
    ''' </summary>
    Public Sub PlaceAndShow(ByVal hidden As Boolean, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer, Optional ByVal applyBounds As Boolean = True)
        If ChildForm IsNot Nothing Then
            ' ChildForm must be of the concrete type matching IsMetroStyle, otherwise CType throws
            ' InvalidCastException.
            If Not ActiveWindowProvider.IsMetroStyle Then
                ' The form is hidden before its bounds change, so it is repositioned while not
                ' visible.
                CType(ChildForm, ChildForm_NATIVE).Visible = False
                CType(ChildForm, ChildForm_NATIVE).Refresh()
                If applyBounds Then
                    CType(ChildForm, ChildForm_NATIVE).Left = CInt(x / AppContext.AppContext.ScaleX)
                    CType(ChildForm, ChildForm_NATIVE).Top = CInt(y / AppContext.AppContext.ScaleY)
                    CType(ChildForm, ChildForm_NATIVE).Width = CInt(w / AppContext.AppContext.ScaleX)
                    CType(ChildForm, ChildForm_NATIVE).Height = CInt(h / AppContext.AppContext.ScaleY)
                End If
                ' The border is made Sizable whatever applyBounds is, so the user can drag it and
                ' fire the ResizeBegin/ResizeEnd handlers wired below.
                CType(ChildForm, ChildForm_NATIVE).FormBorderStyle = FormBorderStyle.Sizable
                If Not hidden Then
                    ' Failures while showing or selecting are only logged, so the layout refresh
                    ' and handler wiring below still run.
                    Try
                        CType(ChildForm, ChildForm_NATIVE).Visible = True
                        CType(ChildForm, ChildForm_NATIVE).Enabled = True
                        CType(ChildForm, ChildForm_NATIVE).Select()
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            Else
                CType(ChildForm, ChildForm_METRO).Visible = False
                CType(ChildForm, ChildForm_METRO).Refresh()
                If applyBounds Then
                    CType(ChildForm, ChildForm_METRO).Left = CInt(x / AppContext.AppContext.ScaleX)
                    CType(ChildForm, ChildForm_METRO).Top = CInt(y / AppContext.AppContext.ScaleY)
                    CType(ChildForm, ChildForm_METRO).Width = CInt(w / AppContext.AppContext.ScaleX)
                    CType(ChildForm, ChildForm_METRO).Height = CInt(h / AppContext.AppContext.ScaleY)
                End If
                CType(ChildForm, ChildForm_METRO).FormBorderStyle = FormBorderStyle.Sizable
                If Not hidden Then
                    Try
                        CType(ChildForm, ChildForm_METRO).Visible = True
                        CType(ChildForm, ChildForm_METRO).Enabled = True
                        CType(ChildForm, ChildForm_METRO).Select()
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If
        ElseIf _fallbackScreen IsNot Nothing Then
        End If
        ' Runs in every path, including when neither ChildForm nor _fallbackScreen is set.
        RefreshLayoutForMode(False)
        If ChildForm IsNot Nothing Then
            If Not ActiveWindowProvider.IsMetroStyle Then
                ' ResizeBegin and ResizeEnd bracket a user resize with OnActivated and
                ' OnDeactivated. Move and Resize go to the host-resize handlers in between.
                AddHandler CType(ChildForm, ChildForm_NATIVE).ResizeBegin, AddressOf OnActivated
                AddHandler CType(ChildForm, ChildForm_NATIVE).Move, AddressOf OnHostResized
                AddHandler CType(ChildForm, ChildForm_NATIVE).Resize, AddressOf OnHostResizedWhenActive
                AddHandler CType(ChildForm, ChildForm_NATIVE).ResizeEnd, AddressOf OnDeactivated
            Else
                AddHandler CType(ChildForm, ChildForm_METRO).ResizeBegin, AddressOf OnActivated
                AddHandler CType(ChildForm, ChildForm_METRO).Move, AddressOf OnHostResized
                AddHandler CType(ChildForm, ChildForm_METRO).Resize, AddressOf OnHostResizedWhenActive
                AddHandler CType(ChildForm, ChildForm_METRO).ResizeEnd, AddressOf OnDeactivated
            End If
        Else
            ' In tab mode the panel's Resize goes to OnScreenResize, which runs the same
            ' activate/deactivate pair in one step.
            AddHandler ContentPanel.Resize, AddressOf OnScreenResize
        End If
        ' The icon is set last, after the host has been shown and wired.
        ApplyIcon()
    End Sub

    ''' <summary>
    ''' Form mode reads the concrete form's Visible, tab mode returns the last value set, and with
    ''' no host the result is False.
    ''' </summary>
    Public Property Shown As Boolean
        Get
            If ChildForm IsNot Nothing Then
                If Not ActiveWindowProvider.IsMetroStyle Then
                    Return CType(ChildForm, ChildForm_NATIVE).Visible
                Else
                    Return CType(ChildForm, ChildForm_METRO).Visible
                End If
            ElseIf _fallbackScreen IsNot Nothing Then
                Return _fallbackVisible
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If ChildForm IsNot Nothing Then
                If Not ActiveWindowProvider.IsMetroStyle Then
                    CType(ChildForm, ChildForm_NATIVE).Visible = value
                    ' Only showing brings the form to the front. Hiding leaves the z-order alone.
                    If value Then CType(ChildForm, ChildForm_NATIVE).BringToFront()
                Else
                    CType(ChildForm, ChildForm_METRO).Visible = value
                    If value Then CType(ChildForm, ChildForm_METRO).BringToFront()
                End If
            ElseIf _fallbackScreen IsNot Nothing Then
            End If
            _fallbackVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to the form's Enabled or to _fallbackScreen.Enabled. With no host the getter
    ''' returns False and the setter does nothing.
    ''' </summary>
    Public Property ContentEnabled As Boolean
        Get
            If ChildForm IsNot Nothing Then
                If Not ActiveWindowProvider.IsMetroStyle Then
                    Return CType(ChildForm, ChildForm_NATIVE).Enabled
                Else
                    Return CType(ChildForm, ChildForm_METRO).Enabled
                End If
            ElseIf _fallbackScreen IsNot Nothing Then
                Return _fallbackScreen.Enabled
            Else
                Return False
            End If
        End Get
        Set(ByVal value As Boolean)
            If ChildForm IsNot Nothing Then
                If Not ActiveWindowProvider.IsMetroStyle Then
                    CType(ChildForm, ChildForm_NATIVE).Enabled = value
                Else
                    CType(ChildForm, ChildForm_METRO).Enabled = value
                End If
            ElseIf _fallbackScreen IsNot Nothing Then
                _fallbackScreen.Enabled = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' In form mode the form is closed directly. In tab mode every tab container's Document-side
    ''' bars are searched, and the bar holding this page is handed to BarCloseRequested.
    ''' </summary>
    Public Sub CloseWindow()
        If ChildForm IsNot Nothing Then
            If Not ActiveWindowProvider.IsMetroStyle Then
                CType(ChildForm, ChildForm_NATIVE).Close()
            Else
                CType(ChildForm, ChildForm_METRO).Close()
            End If
        ElseIf _fallbackScreen IsNot Nothing Then
            Dim foundBar As DevComponents.DotNetBar.Bar = Nothing
            ' The Exit For below leaves only the items loop. The bar and container loops keep
            ' going, so if several Document bars hold this FormIndex, the last one found is the
            ' one closed.
            For Each container As UserControlTabContainer In MelriZaCommonModule.TabContainers
                For Each dockBar As DevComponents.DotNetBar.Bar In container.GetBarManager().Bars
                    If dockBar.DockSide = DevComponents.DotNetBar.eDockSide.Document Then
                        For Each item As DevComponents.DotNetBar.BaseItem In dockBar.Items
                            ' Each item's hosted ScreenContent reports its window index, which is
                            ' matched against this page's FormIndex.
                            Dim index As Integer = CType(CType(item, DevComponents.DotNetBar.DockContainerItem).Control, ScreenContent).GetwindowIndex()
                            If index = FormIndex Then
                                Try
                                    foundBar = dockBar
                                    Exit For
                                Catch ex As Exception
                                    CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                End Try
                            End If
                        Next
                    End If
                Next
            Next
            ' When no bar matches, no event is raised and nothing closes.
            If foundBar IsNot Nothing Then
                RaiseEvent BarCloseRequested(foundBar)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Panel input handlers are removed in both modes. Form mode also removes the form's key,
    ''' resize, click, closing and activation handlers, and tab mode removes the scroll bar, resize
    ''' and screen-click handlers. VB's RemoveHandler is a no-op for a handler that was never added.
    ''' </summary>
    Public Sub DetachHandlers()
        If ChildForm IsNot Nothing Then
            RemoveHandler ContentPanel.DoubleClick, AddressOf OnDisplayModeCheck
            RemoveHandler ContentPanel.Paint, AddressOf OnStripChartPaint
            RemoveHandler ContentPanel.MouseDown, AddressOf OnAreaMouseDown
            RemoveHandler ContentPanel.MouseUp, AddressOf OnAreaMouseUp
            RemoveHandler ContentPanel.MouseMove, AddressOf OnAreaMouseMove
            RemoveHandler ContentPanel.MouseWheel, AddressOf OnAreaMouseWheel
            RemoveHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
            RemoveHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp
            RemoveHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
            RemoveHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
            RemoveHandler ContentPanel.MouseHover, AddressOf HandleCalibrationMode
            If Not ActiveWindowProvider.IsMetroStyle Then
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).KeyUp, AddressOf HandleKeyUp
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).KeyDown, AddressOf HandleKeyDown
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).ResizeBegin, AddressOf OnActivated
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).ResizeEnd, AddressOf OnDeactivated
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Click, AddressOf OnFormActivated
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).FormClosing, AddressOf OnFormClosing
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Activated, AddressOf OnLoadRequested
                RemoveHandler CType(ChildForm, ChildForm_NATIVE).Deactivate, AddressOf OnRefreshClick
            Else
                RemoveHandler CType(ChildForm, ChildForm_METRO).KeyUp, AddressOf HandleKeyUp
                RemoveHandler CType(ChildForm, ChildForm_METRO).KeyDown, AddressOf HandleKeyDown
                RemoveHandler CType(ChildForm, ChildForm_METRO).ResizeBegin, AddressOf OnActivated
                RemoveHandler CType(ChildForm, ChildForm_METRO).ResizeEnd, AddressOf OnDeactivated
                RemoveHandler CType(ChildForm, ChildForm_METRO).Click, AddressOf OnFormActivated
                RemoveHandler CType(ChildForm, ChildForm_METRO).FormClosing, AddressOf OnFormClosing
                RemoveHandler CType(ChildForm, ChildForm_METRO).Activated, AddressOf OnLoadRequested
                RemoveHandler CType(ChildForm, ChildForm_METRO).Deactivate, AddressOf OnRefreshClick
            End If
        Else
            RemoveHandler ContentPanel.DoubleClick, AddressOf OnDisplayModeCheck
            RemoveHandler ContentPanel.Paint, AddressOf OnStripChartPaint
            RemoveHandler ContentPanel.MouseDown, AddressOf OnAreaMouseDown
            RemoveHandler ContentPanel.MouseUp, AddressOf OnAreaMouseUp
            RemoveHandler ContentPanel.MouseMove, AddressOf OnAreaMouseMove
            RemoveHandler ContentPanel.MouseWheel, AddressOf OnAreaMouseWheel
            RemoveHandler ContentPanel.KeyDownPre, AddressOf HandleKeyDown
            RemoveHandler ContentPanel.KeyUpPre, AddressOf HandleKeyUp
            RemoveHandler ContentPanel.KeyDown, AddressOf HandleKeyDown
            RemoveHandler ContentPanel.KeyUp, AddressOf HandleKeyUp
            RemoveHandler ContentPanel.MouseHover, AddressOf HandleCalibrationMode
            ' The panel must hold a control keyed "VScrollBarO" that is a VScrollBar.
            RemoveHandler CType(ContentPanel.Controls("VScrollBarO"), VScrollBar).ValueChanged, AddressOf OnScrollValueChanged
            RemoveHandler ContentPanel.Resize, AddressOf OnScreenResize
            RemoveHandler _fallbackScreen.Click, AddressOf OnFormActivated
        End If
    End Sub

    ''' <summary>
    ''' image is ByRef, so a successful capture lands in the caller's variable, limited by
    ''' DisplayPreviewImageMaxSize.
    ''' </summary>
    Private Function TryCapture(ByVal target As Control, ByRef image As Bitmap) As Boolean
        Dim result As Boolean
        ' A capture is attempted only when page previews are on (DisplayPreviewEnable 1). Otherwise, or on any exception, the
        ' result is False and image is left to the callee.
        If MelriZaCommonModule.DisplayPreviewEnable = 1 Then
            Try
                result = App.DeviceStatus.CalibrationTools.CaptureControlToBitmap(target, image, MelriZaCommonModule.DisplayPreviewImageMaxSize)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                result = False
            End Try
        Else
            result = False
        End If
        Return result
    End Function

    ''' <summary>
    ''' Goes through ItemControllers(FormIndex), not this instance directly. Calling OnActivated
    ''' then OnDeactivated makes one panel resize act as a full begin/end resize cycle, as
    ''' ResizeBegin/ResizeEnd do in form mode.
    ''' </summary>
    Private Sub OnScreenResize(ByVal sender As Object, ByVal e As EventArgs)
        MelriZaCommonModule.ItemControllers(FormIndex).OnActivated(sender, e)
        MelriZaCommonModule.ItemControllers(FormIndex).OnDeactivated(sender, e)
    End Sub

    ''' <summary>
    ''' Example: DockedTabsMode 0, PageKey "Main" and RealChild True give None, because the left
    ''' side is False. DockedTabsMode 1 with RealChild True gives Loaded.
    ''' </summary>
    Public Function ResolveKind() As App.DeviceStatus.CalibrationTools.LoadStatus
        Dim kind As App.DeviceStatus.CalibrationTools.LoadStatus = App.DeviceStatus.CalibrationTools.LoadStatus.None
        ' Or and And do not short-circuit, so both sides always run and FormStates(FormIndex)
        ' must exist even when the first test fails. In VB a Nothing PageKey also compares equal
        ' to "". The result is Loaded only when RealChild is set.
        If (MelriZaCommonModule.DockedTabsMode = 1 Or PageKey = "") And MelriZaCommonModule.FormStates(FormIndex).RealChild Then kind = App.DeviceStatus.CalibrationTools.LoadStatus.Loaded
        Return kind
    End Function

    ''' <summary>
    ''' After a scroll the control order is rebuilt, focus is cleared, the pending selection is
    ''' emptied, and then the selection is refreshed.
    ''' </summary>
    Public Sub OnScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        RebuildControlOrder(True)
        ' Clearing ActiveControl leaves no control focused after the contents have moved.
        FormController.ActiveControl = Nothing
        PendingItems.Clear()
        RefreshSelection(3, False)
    End Sub

    ''' <summary>
    ''' In tab mode a page that is not found leaves everything unchanged. Any failure, such as no
    ''' bar or dock item for FormIndex, is logged and swallowed.
    ''' </summary>
    Public Sub ApplyIcon()
        If ChildForm IsNot Nothing Then
            If Not ActiveWindowProvider.IsMetroStyle Then
                ' The icon goes to the form held in AppContext.ChildForms at FormIndex, not to
                ' ChildForm itself.
                CType(AppContext.AppContext.ChildForms(FormIndex), ChildForm_NATIVE).Icon = WindowIcon
            Else
                CType(AppContext.AppContext.ChildForms(FormIndex), ChildForm_METRO).Icon = WindowIcon
            End If
        Else
            Try
                Dim page As UserControlTabContainer = App.DeviceStatus.CalibrationTools.FindPageByKey(PageKey)
                If page IsNot Nothing Then
                    Dim dockBar As DevComponents.DotNetBar.Bar = page.GetBarFromWindowIndex(FormIndex)
                    ' BackColor is assigned only when it differs from SystemColors.Control, so
                    ' repeated calls don't set it again.
                    If dockBar.BackColor <> SystemColors.Control Then dockBar.BackColor = SystemColors.Control
                    Dim dockItem As DevComponents.DotNetBar.DockContainerItem = page.GetDockItemFromWindowIndex(FormIndex)
                    ' Refresh makes the dock item show the new icon.
                    dockItem.Icon = WindowIcon
                    dockItem.Refresh()
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Only the right button acts. The click point, in panel coordinates, becomes the drag origin
    ''' and the menu position, and popup state is reset before the menu opens.
    ''' </summary>
    Public Sub OnRightClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        If e.Button = MouseButtons.Right Then
            _dragStartX = e.X
            _dragStartY = e.Y
            ResetPopupState()
            ShowContextMenu(e.X, e.Y)
        End If
    End Sub

    ''' <summary>
    ''' The button stays 22x22 in both states. Only the image and visibility change, and the shown
    ''' handle is brought in front of sibling controls.
    ''' </summary>
    Public Sub ShowMoveHandle(ByVal visible As Boolean)
        _closeButton.Visible = visible
        If visible Then
            _closeButton.Width = 22
            _closeButton.Height = 22
            _closeButton.Image = My.Resources.move6
            _closeButton.BringToFront()
        Else
            _closeButton.Image = Nothing
            _closeButton.Width = 22
            _closeButton.Height = 22
        End If
    End Sub

    ''' <summary>
    ''' Returns at once when no selected colour can be read. The dialog previews each colour live
    ''' through OnColorPicked. On OK the final RGB is applied, and otherwise the starting colour is
    ''' reapplied, which undoes the previews.
    ''' </summary>
    Public Sub PickColor()
        Dim currentColor As Color
        If Not TryReadSelectedColor(currentColor) Then Return
        Dim picker As New ECTColorPicker.Cp(AppContext.AppContext.LanguageData, MelriZaCommonModule.OperatorName, 200) With {
            .StartPosition = FormStartPosition.CenterScreen,
            .HeaderText = CalneZa.EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, "frmColorPicker", MelriZaCommonModule.OperatorName, "WINNAME", "", Nothing, False),
            .DialogLabel = "",
            .RGB = currentColor}
        AddHandler picker.ColorPickerChanged, AddressOf OnColorPicked
        ' ShowDialog blocks until the modal picker, owned by frmMDI, is closed.
        picker.ShowDialog(My.Forms.frmMDI)
        ' The handler is removed before the final apply, so the picker can no longer change the
        ' selection.
        RemoveHandler picker.ColorPickerChanged, AddressOf OnColorPicked
        If picker.DialogResult = DialogResult.OK Then
            ApplyColorToSelected(picker.RGB)
        Else
            ApplyColorToSelected(currentColor)
        End If
        ' A form shown with ShowDialog is not disposed on close, so it is disposed here.
        picker.Dispose()
    End Sub

    ''' <summary>
    ''' Matches the ColorPickerChanged signature. oldColor is not used.
    ''' </summary>
    Private Sub OnColorPicked(ByVal newColor As Color, ByVal oldColor As Color)
        ApplyColorToSelected(newColor)
    End Sub

    ''' <summary>
    ''' Processes one pending write, and only when some writer is enabled. HasEnabledWriters also
    ''' updates the status-strip icon as a side effect.
    ''' </summary>
    Public Sub OnWriterChanged(ByVal sender As Object, ByVal e As EventArgs)
        If HasEnabledWriters() Then ProcessNextWrite()
    End Sub

    ''' <summary>
    ''' Recounts from zero the controls in ControlCache(index) that have CtrlAggiornabile set.
    ''' CShort throws OverflowException past 32767.
    ''' </summary>
    Public Sub CountUpdatableControls(ByVal index As Short)
        MelriZaCommonModule.FormStates(index).QuantitaOggettiFinestra = 0
        For Each ctrl As TalvaLor.CtrlWinClass In MelriZaCommonModule.ControlCache(index).Values
            If ctrl.CtrlAggiornabile Then MelriZaCommonModule.FormStates(index).QuantitaOggettiFinestra = CShort(MelriZaCommonModule.FormStates(index).QuantitaOggettiFinestra + 1)
        Next
        ' Runs after every recount, whatever count results.
        App.DeviceStatus.CalibrationTools.ResetCalibrationStateIfInactive()
    End Sub

    ''' <summary>
    ''' CLng rounds halves to even: 2.5 gives 2 and 3.5 gives 4. Values outside the Long range throw
    ''' OverflowException.
    ''' </summary>
    Private Function RoundToLong(ByVal value As Double) As Long
        Return CLng(value)
    End Function

    ''' <summary>
    ''' Builds the tooltip from the control's description plus the text for its no-communication
    ''' reason. The reason is worked out from grid visibility, whether calibration is running, the
    ''' first device and the page's Parola_Ok.
    ''' </summary>
    Private Sub ReportErrorReason(ByVal ctrl As TalvaLor.CtrlWinClass)
        Dim text As String = ctrl.CustomDescription
        Dim reason As TalvaLor.DisplayErrorReason = ctrl.NoCommunicationDictionaryID(MelriZaCommonModule.IsGridVisible, ApplicationRuntime.PollingModule.IsCalibrationRunning, AppContext.AppContext.Devices(0), MelriZaCommonModule.FormStates(FormIndex).Base.Parola_Ok)
        ' A reason of zero or less adds nothing. Description "Temp" with reason 2 gives "Temp", a
        ' blank line, then ErrorReasonTexts(2).
        If reason > 0 Then text = text & Environment.NewLine & Environment.NewLine & AppContext.AppContext.ErrorReasonTexts(reason)
        ' The tooltip is set only when its text changes. LatestErrorReasonCode is stored in every
        ' case, including 0.
        If text <> GetTooltipText(ctrl) Then SetTooltipText(ctrl, text)
        ctrl.LatestErrorReasonCode = reason
    End Sub

    ''' <summary>
    ''' The field and the FormStates flag are always written. The "* " caption marker changes only
    ''' while the page is not Frozen, and UpdateCaption runs only on a change: setting True twice
    ''' updates the caption once.
    ''' </summary>
    Public Property Modified As Boolean
        Get
            Return _hasPendingRedraw
        End Get
        Set(ByVal value As Boolean)
            _hasPendingRedraw = value
            MelriZaCommonModule.FormStates(FormIndex).StatoDatiModificati = value
            If Not MelriZaCommonModule.FormStates(FormIndex).Frozen Then
                If value Then
                    If _dirtyMarker = "" Then
                        _dirtyMarker = "* "
                        UpdateCaption("")
                    End If
                Else
                    If _dirtyMarker = "* " Then
                        _dirtyMarker = ""
                        UpdateCaption("")
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stops at the first enabled writer. When the panel holds the "info" StatusStrip, its
    ''' "dynamicchangeimage" item is shown or hidden to match, and the strip is redrawn only when
    ''' that visibility changes.
    ''' </summary>
    Public Function HasEnabledWriters() As Boolean
        Dim anyEnabled As Boolean = False
        For Each pair As KeyValuePair(Of String, ValueWriterClass) In EditorsByKey
            Dim enabled As Boolean = pair.Value.Enabled
            If enabled Then
                anyEnabled = True
                Exit For
            End If
        Next
        If ContentPanel.Controls("info") IsNot Nothing Then
            ' The item "dynamicchangeimage" must exist on the strip.
            If Not (CType(ContentPanel.Controls("info"), StatusStrip).Items("dynamicchangeimage").Visible = anyEnabled) Then
                CType(ContentPanel.Controls("info"), StatusStrip).Items("dynamicchangeimage").Visible = anyEnabled
                CType(ContentPanel.Controls("info"), StatusStrip).Refresh()
                ContentPanel.Refresh()
            End If
        End If
        Return anyEnabled
    End Function

    ''' <summary>
    ''' sender must be a ThreeState. Its value is stored as a string in the found control's history,
    ''' and then ProcessNextWrite is called repeatedly until it returns False, draining the queue.
    ''' </summary>
    Private Sub OnThreeStateChanged(ByVal sender As Object, ByVal value As Object)
        Dim text As String = ""
        text = Convert.ToString(value)
        ' RefreshTimer is turned off first and is not turned back on in this method, even when no
        ' control is found.
        RefreshTimer.Enabled = False
        Dim found As Boolean = False
        ' found is set ByRef by the lookup. When it is False, nothing more happens.
        Dim ctrl As TalvaLor.CtrlWinClass = App.DeviceStatus.CalibrationTools.FindControlByKey(CType(sender, ECT3StateControl.ThreeState).CtrlWinKey, found)
        If found Then
            PushHistory(ctrl, text)
            While ProcessNextWrite()
            End While
        End If
    End Sub

    ''' <summary>True while the page is a strip chart (the log takes such pages only in its fixed-area and snapshot modes).</summary>
    Public ReadOnly Property DataRight_LogSignalStripChart As Boolean
        Get
            ' Compares the page's communication submode in FormStates(FormIndex) with the
            ' strip-chart display mode.
            Return MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
        End Get
    End Property

End Class
End Namespace
