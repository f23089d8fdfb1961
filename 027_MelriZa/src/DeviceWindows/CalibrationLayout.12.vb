' Runs one window's editing surface: wheel-driven slider steps, resize handling, background and
' status-icon refresh, and the selection of the window's controls. The selection routines filter
' the shared AppContext.AppState.SWtmKJTMXC collection by WindowIndex and read that window's
' FormStates entry. A click goes through OnControlClicked, which sets Selected flags and then
' calls UpdateFocusedControl and RebuildSelection. RebuildSelection compares the selection with
' PendingUpdates, records the selected controls there, places the four bound markers, the
' highlight and the action button, and may reload the properties panel. HandleResize repeats the
' rebuild sequence: clear SelectedWindow, empty PendingUpdates, then call RebuildSelection.
Imports TalvaLor, DorroLio
Imports Nevron.Chart.WinForm
Imports MelriZa
Imports Common.WindowManager
Imports MelriZa.DisplayFormStateClass
Imports MelriZa.DisplayFormStateClass.DISPLAYFORMMODE

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

#Region "sliding management"

  Sub OnMiddleMouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    ' Only the middle button reaches the LKI82VUBY8 call; any other button is ignored here.
    If e.Button = MouseButtons.Middle Then
      Dim test As Boolean
      test = False
      LKI82VUBY8(13, 0, test)
    End If
  End Sub

  Sub OnMouseWheel2(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    Dim durata As Integer = 16

    ' The step size comes from the Shift key state: 1 while Shift is held, 0 otherwise, and it is
    ' passed unchanged to incrementa or decrementa.
    Dim MyCTRLPressed As Boolean = UiServices.MainForms.Computer.Keyboard.ShiftKeyDown
    Dim INCREMENT As Integer = 0
    If MyCTRLPressed Then INCREMENT = 1 Else INCREMENT = 0

    ' Wheel input does nothing unless this window's EditFreedomFlag is set.
    If AppContext.AppState.FormStates(WindowIndex).EditFreedomFlag Then ' SE NEL DISPLAY E' SBLOCCATO IL MOUSE

      ' A positive Delta steps up and a negative one steps down. A Delta of exactly 0 changes
      ' nothing.
      If e.Delta > 0 Then
        'azione1
        _valueSlider.incrementa(INCREMENT)
        ' After each step, the slider's bin value (through CInt) is applied with SetSliderValue,
        ' so the shown value follows the slider state.
        Call SetSliderValue(CInt(_valueSlider.GetSlidingFreedomValueBin))
      ElseIf e.Delta < 0 Then
        'azione2
        _valueSlider.decrementa(INCREMENT)
        Call SetSliderValue(CInt(_valueSlider.GetSlidingFreedomValueBin))
      End If

    End If

  End Sub

#End Region

  ''' <summary>
  ''' Frames _primaryVariable with 2 pixels of margin on each side. For PosX 100 and Width 50, the
  ''' box gets Left 98 and Width 54. The height comes from _leftBounds, so this relies on
  ''' RebuildSelection having placed that marker first. Nothing happens when _primaryVariable is
  ''' Nothing.
  ''' </summary>
  Sub PositionHighlight()

    If _primaryVariable Is Nothing Then Exit Sub
    _highlightBox.Left = _primaryVariable.PosX - 2
    _highlightBox.Top = _primaryVariable.PosY
    _highlightBox.Width = _primaryVariable.Width + 4
    _highlightBox.Height = _leftBounds.Height + 4

    SetBottomMarkerVisible(True)

  End Sub

  ''' <summary>
  ''' Returns False and does nothing when Screen still has the size seen on the last call. Otherwise
  ''' it stores the new size, does mode-specific work, reselects outside and stacked controls, and
  ''' returns True. The rebuild argument only matters in display mode.
  ''' </summary>
  Public Function HandleResize(ByVal rebuild As Boolean) As Boolean
    Dim area As EditArea
    Dim areaHeight As Integer
    Dim otherFound As Boolean
    Dim controlFound As Boolean

    If _lastWidth = Screen.Width And _lastHeight = Screen.Height Then
      Return False
    Else
      _lastWidth = Screen.Width
      _lastHeight = Screen.Height
      Select Case AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione
        Case MODALITA_COMUNICAZIONE_DISPLAY
          UpdateBackground()
          ' PendingUpdates is emptied and SelectedWindow cleared before RebuildSelection. That way
          ' its comparison always detects a change and records the selection again. With a
          ' selection, the list is too short. With none, SelectedWindow is Nothing.
          If GetDisplayMode() = Common.WindowManager.Compact.Edit And rebuild Then
            RebuildWindowControls(False, False)
            FormManagement.FormManager.SelectedWindow = Nothing
            PendingUpdates.Clear()
            RebuildSelection(3, False)
          End If
        Case MODALITA_COMUNICAZIONE_CALIBRAZIONE
          UpdateBackground()
          area.Left2 = 0
          area.Top2 = 0
          area.Right2 = Screen.Width - 0
          ' Only the height of this area is used. With Screen.Height 600 and
          ' StripChart.GetStatusBarHeight() returning 120, areaHeight is 480.
          area.Bottom2 = Screen.Height - StripChart.GetStatusBarHeight()
          areaHeight = area.Bottom2 - area.Top2
          ' Each control of type 104 or 105 in this window is stretched to areaHeight. Any other
          ' type in this window sets otherFound, which decides the rebuild below.
          For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
            If ctrl.windowindex = WindowIndex Then
              Select Case ctrl.tipo
                Case 104, 105
                  Dim target As New System.Windows.Forms.Control()
                  TryGetControl(ctrl.MyKeyInCollection, controlFound, target)
                  ' A control is resized only when TryGetControl reports it found; otherwise it
                  ' keeps its height.
                  If controlFound Then target.Height = areaHeight
                Case Else
                  otherFound = True
              End Select
            End If
          Next
          ' This rebuild ignores the rebuild argument. It runs whenever the window holds a control
          ' of another type and is in Compact.Edit.
          If otherFound Then
            If GetDisplayMode() = Common.WindowManager.Compact.Edit Then
              RebuildWindowControls(False, False)
              FormManagement.FormManager.SelectedWindow = Nothing
              PendingUpdates.Clear()
              RebuildSelection(3, False)
            End If
          End If
        Case MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
          ' In strip-chart mode only the minimum size is enforced, and the background is not
          ' redrawn.
          StripChart.EnforceMinimumSize()
      End Select
      ' These two selections run after every size change, whatever the mode.
      Call SelectOutsideControls(True, False)
      Call SelectStackedControls(True)
      Return True
    End If
  End Function

  ''' <summary>
  ''' Picks one of four backgrounds from the dot flag and whether _backgroundImage is set, then
  ''' refreshes Screen so the change is drawn at once.
  ''' </summary>
  Public Sub UpdateBackground()
    If AppContext.AppState.FormStates(WindowIndex).Flag_disegna_puntini Then
      ' With the dot flag set and no stored image, the dot resource is tiled. A stored image is
      ' handed to SetScaledBackgroundImage instead.
      If _backgroundImage Is Nothing Then
        Screen.BackgroundImage = My.Resources.puntino_modifica_W1
        Screen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
      Else
        Common.WindowManager.SetScaledBackgroundImage(Screen, _backgroundImage)
      End If
    Else
      ' Without the dot flag, a stored image is stretched over the whole screen. With no image,
      ' the system control color is used and any earlier image is removed.
      If _backgroundImage IsNot Nothing Then
        Screen.BackgroundImage = _backgroundImage
        Screen.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
      Else
        Screen.BackColor = System.Drawing.SystemColors.Control
        Screen.BackgroundImage = Nothing
      End If
    End If
    Screen.Refresh()
  End Sub

  ''' <summary>
  ''' While LogEnable is set, DisableLogging runs, otherwise EnableLogging. The method then
  ''' refreshes the three status-strip icons, the child form icon and the channel logger, and
  ''' finally command visibility.
  ''' </summary>
  Public Sub RefreshStatusIcons()
    If AppContext.AppState.FormStates(WindowIndex).LogEnable Then
      DisableLogging()
    Else
      EnableLogging()
    End If
    Dim logImage As System.Drawing.Image = Nothing
    Dim channelImage As System.Drawing.Image = Nothing
    Dim clockImage As System.Drawing.Image = Nothing
    ' The three images go to the status-strip slots in order: the first to ClockIconIndex, the
    ' second to WriteIconIndex, the third to VariableIconIndex.
    GetClockImages(logImage, channelImage, clockImage)
    ' Every access looks up Screen.Controls("info"), so Screen must hold a StatusStrip with that
    ' name.
    CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.ClockIconIndex).Image = logImage
    ' The log, channel and clock icons are visible only while logging is enabled. The channel icon
    ' also needs IsWriteEnabled.
    CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.ClockIconIndex).Visible = AppContext.AppState.FormStates(WindowIndex).LogEnable
    If MelriZa.ChannelLogger.IsWriteEnabled Then
      CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.WriteIconIndex).Image = channelImage
      CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.WriteIconIndex).Visible = AppContext.AppState.FormStates(WindowIndex).LogEnable
    Else
      CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.WriteIconIndex).Visible = False
    End If
    CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.VariableIconIndex).Image = clockImage
    CType(Screen.Controls("info"), StatusStrip).Items(Common.WindowManager.VariableIconIndex).Visible = AppContext.AppState.FormStates(WindowIndex).LogEnable
    CType(Screen.Controls("info"), StatusStrip).Refresh()
    Dim dbPath As String = Trim(AppContext.AppState.FormStates(WindowIndex).Databasepath)
    Dim dbName As String = Trim(AppContext.AppState.FormStates(WindowIndex).DatabaseName)
    Dim dbExtension As String = Trim(AppContext.AppState.FormStates(WindowIndex).DatabaseExtension)
    ' Each part is trimmed before joining. A path D, name run1 and extension .db give D\run1.db,
    ' so the extension must carry its own dot.
    Dim fullPath As String = dbPath & "\" & dbName & dbExtension
    ' The cast follows the appearance style: Metro forms get the Metro type, others the native
    ' type. Both get the same icon from container type, full path and logging state.
    If ChildForm IsNot Nothing Then
      If Not Appearance.AppearanceSettings.IsMetroStyle Then
        CType(ChildForm, ChildForm_NATIVE).Icon = Common.WindowManager.GetContainerIcon(AppContext.AppState.FormStates(WindowIndex).ContainerType, fullPath, True, AppContext.AppState.FormStates(WindowIndex).LogEnable)
      Else
        CType(ChildForm, ChildForm_METRO).Icon = Common.WindowManager.GetContainerIcon(AppContext.AppState.FormStates(WindowIndex).ContainerType, fullPath, True, AppContext.AppState.FormStates(WindowIndex).LogEnable)
      End If
    End If
    ' The display-format flag reaches ChannelLogger only while logging is enabled. UpdateNow runs
    ' only when the logger reports NeedsUpdate.
    If AppContext.AppState.FormStates(WindowIndex).LogEnable Then MelriZa.ChannelLogger.ApplyFlag(AppContext.AppState.ItemControllers(WindowIndex).UseDisplayFormat)
    If MelriZa.ChannelLogger.NeedsUpdate Then MelriZa.ChannelLogger.UpdateNow()
    Common.WindowManager.UpdateCommandVisibility()
  End Sub

  ''' <summary>
  ''' Sends a click to the type-6 updatable control with the lowest write order. Orders 5, 2 and 9
  ''' are sorted to 2, 5, 9. If order 2 belongs to a type-4 control and order 5 to a type-6 one, the
  ''' order-5 control is clicked. The search stops after the first click, and with no type-6 control
  ''' nothing happens.
  ''' </summary>
  Public Sub FocusFirstEditor()
    Common.WindowManager.RenumberControlsOrder(WindowIndex)
    ' The list is rebuilt on every call, after RenumberControlsOrder has refreshed the order
    ' numbers it reads.
    _orderIndexes.Clear()
    For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
      If ctrl.windowindex = WindowIndex Then
        If ctrl.CtrlAggiornabile Then _orderIndexes.Add(ctrl.OrdineScritturaPerLogStoreEChart)
      End If
    Next
    _orderIndexes.Sort()
    For i As Integer = 0 To _orderIndexes.Count - 1
      Dim order As Integer = _orderIndexes(i)
      For Each item As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
        If item.windowindex = WindowIndex Then
          If item.CtrlAggiornabile Then
            If item.OrdineScritturaPerLogStoreEChart = order Then
              If item.tipo = 6 Then
                AppContext.AppState.ItemControllers(WindowIndex).OnControlClicked(item)
                Exit Sub
              End If
            End If
          End If
        End If
      Next
    Next
  End Sub

  ''' <summary>
  ''' When the window is locked, nothing past activation happens. While running, FlagBits 3, 4 and 5
  ''' start horizontal, vertical or combined alignment on the clicked control. Other values leave
  ''' the selection as it is.
  ''' </summary>
  Public Sub OnControlClicked(ByVal clicked As CtrlWinClass)
    Screen.Select()
    Common.WindowManager.ActivateWindowByIndex(WindowIndex)
    ' Read-only mode returns only after the screen has taken focus and ActivateWindowByIndex has run.
    If _isReadOnly Then Exit Sub
    If Common.WindowManager.IsLocked Then Exit Sub
    If Common.WindowManager.IsRunning Then
      Select Case Common.WindowManager.FlagBits
        Case 3
          StartAlignHorizontal(clicked)
        Case 4
          StartAlignVertical(clicked)
        Case 5
          StartAlignBoth(clicked)
      End Select
    Else
      ' Ctrl+click adds the clicked control and keeps the other selections. A plain click leaves
      ' only the control with the clicked ID selected in this window.
      If UiServices.MainForms.Computer.Keyboard.CtrlKeyDown Then
        clicked.Selected = True
      Else
        For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
          If ctrl.windowindex = WindowIndex Then
            Dim isClicked As Boolean = ctrl.ID = clicked.ID
            ' Selected is assigned only when its value actually changes.
            If ctrl.Selected <> isClicked Then ctrl.Selected = isClicked
          End If
        Next
      End If
      UpdateFocusedControl(clicked)
      RebuildSelection(3, False)
    End If
  End Sub

  ''' <summary>
  ''' A clicked updatable type-6 control takes the focus directly. Otherwise the stored focus is
  ''' kept if it still names an updatable type-6 control of this window. If not, a replacement is
  ''' sought: first one with a higher ID, else one with a lower ID.
  ''' </summary>
  Public Sub UpdateFocusedControl(ByVal clicked As CtrlWinClass)
    Dim candidate As CtrlWinClass
    Dim found As Boolean
    Dim focusedExists As Boolean
    Dim controlFound As Boolean
    If clicked.tipo = 6 And clicked.CtrlAggiornabile Then
      AppContext.AppState.FormStates(WindowIndex).Oggetto_focusato = clicked.ID
    Else
      focusedExists = False
      For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
        If ctrl.windowindex = WindowIndex Then
          If ctrl.tipo = 6 And ctrl.CtrlAggiornabile Then
            If AppContext.AppState.FormStates(WindowIndex).Oggetto_focusato = ctrl.ID Then
              focusedExists = True
              Exit For
            End If
          End If
        End If
      Next
      If Not focusedExists Then
        candidate = clicked
        found = False
        ' Each search takes the first match in collection order, not the nearest ID. For a click
        ' on ID 7 with type-6 controls 12 and 9 listed in that order, 12 is chosen.
        For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
          If ctrl.windowindex = WindowIndex Then
            If ctrl.ID > clicked.ID And ctrl.tipo = 6 And ctrl.CtrlAggiornabile Then
              found = True
              candidate = ctrl
              Exit For
            End If
          End If
        Next
        If Not found Then
          For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
            If ctrl.windowindex = WindowIndex Then
              If ctrl.ID < clicked.ID And ctrl.tipo = 6 And ctrl.CtrlAggiornabile Then
                found = True
                candidate = ctrl
                Exit For
              End If
            End If
          Next
        End If
        ' The candidate takes the focus only when its screen control is visible. Otherwise
        ' Oggetto_focusato keeps its previous value.
        If found Then
          Dim target As New System.Windows.Forms.Control()
          TryGetControl(candidate.MyKeyInCollection, controlFound, target)
          If found Then
            If target.Visible Then AppContext.AppState.FormStates(WindowIndex).Oggetto_focusato = candidate.ID
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Hides the bottom marker and the action button together.
  ''' </summary>
  Public Sub HideActionButton()
    SetBottomMarkerVisible(False)
    _actionButton.Visible = False
  End Sub

  ''' <summary>
  ''' Hides only the bottom marker and leaves the action button as it is.
  ''' </summary>
  Public Sub HideHighlight()
    SetBottomMarkerVisible(False)
  End Sub

  ''' <summary>
  ''' First checks whether the selected updatable controls, in collection order, still match
  ''' PendingUpdates by key and custom size. When they differ, it records them again, clones the
  ''' first into SelectedWindow, repositions the markers and action button, and then handles the
  ''' properties panel according to mode.
  ''' </summary>
  Public Sub RebuildSelection(ByVal mode As Byte, Optional ByVal noControls As Boolean = False)
    Dim controlFound As Boolean
    Dim selLeft As Integer
    Dim selTop As Integer
    Dim selWidth As Integer
    Dim selHeight As Integer
    Dim offsetX As Integer = 0
    Dim offsetY As Integer = 0
    Dim count As Integer = 0
    Dim shown As Integer = 0
    Dim changed As Boolean = False
    Dim sizeChanged As Boolean = False
    Dim index As Integer = -1
    For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
      If ctrl.windowindex = WindowIndex And ctrl.CtrlAggiornabile And ctrl.Selected Then
        index += 1
        ' With PendingUpdates holding A and B, a selection of A and C mismatches at index 1. A, B
        ' and C runs past the list. A alone matches in this loop, so changed stays False unless
        ' SelectedWindow is Nothing.
        If PendingUpdates.Count > index Then
          If PendingUpdates(index).Key <> ctrl.MyKeyInCollection Or PendingUpdates(index).Size <> ctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) Then
            changed = True
            If PendingUpdates(index).Size <> ctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable) Then sizeChanged = True
            Exit For
          End If
        Else
          changed = True
          Exit For
        End If
      End If
    Next
    ' When no control is selected but entries remain, the properties panel is hidden and a rebuild
    ' is forced.
    If index = -1 And PendingUpdates.Count > 0 Then
      FormManagement.FormManager.HideProperties(True)
      changed = True
    End If
    If Not changed Then
      If FormManagement.FormManager.SelectedWindow Is Nothing Then changed = True
    End If
    If changed Then
      count = 0
      Dim showControls As Boolean = True
      ' For calibration lists of type 104 or 105, no screen controls are looked up. shown stays 0,
      ' and the action button is hidden below.
      If AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione = MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
        Select Case AppContext.AppState.FormStates(WindowIndex).CalibrationListType
          Case 104, 105
            showControls = False
        End Select
      End If
      ' With noControls set, ClearEntries is skipped, as is all marker and button positioning
      ' further down.
      If Not noControls Then ClearEntries()
      For Each ctrl As CtrlWinClass In AppContext.AppState.SWtmKJTMXC
        If ctrl.windowindex = WindowIndex Then
          If ctrl.CtrlAggiornabile Then
            If ctrl.Selected Then
              Dim update As PendingUpdate
              update.Key = ctrl.MyKeyInCollection
              update.Size = ctrl.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
              PendingUpdates.Add(update)
              count += 1
              ' Only the first selected control is cloned into SelectedWindow. Modes 2 and 3
              ' always do this, other modes only when a custom size changed.
              If count = 1 Then
                Select Case mode
                  Case 2, 3
                    FormManagement.FormManager.SelectedWindow = New CtrlWinClass()
                    FormManagement.FormManager.SelectedWindow = CType(ctrl.Clone(), CtrlWinClass)
                  Case Else
                    If sizeChanged Then
                      FormManagement.FormManager.SelectedWindow = New CtrlWinClass()
                      FormManagement.FormManager.SelectedWindow = CType(ctrl.Clone(), CtrlWinClass)
                    End If
                End Select
              End If
              If showControls And Not noControls Then
                Dim target As New System.Windows.Forms.Control()
                TryGetControl(ctrl.MyKeyInCollection, controlFound, target)
                shown += 1
                shown += 1
              End If
            End If
          End If
        End If
      Next
      If Not noControls Then
        If shown > 0 Then
          ' The four markers are 1-pixel lines around the selection. For left 100, top 50, width
          ' 80 and height 30: the top line sits at (100,48), the bottom at (100,80), the left at
          ' (98,50) and the right at (180,50).
          GetSelectionBounds(selLeft, selTop, selWidth, selHeight)
          _primaryVariable.PosY = selTop - 2 + offsetY
          _primaryVariable.PosX = selLeft + offsetX
          _primaryVariable.Height = 1
          _primaryVariable.Width = selWidth
          _bottomBounds.PosY = selTop + selHeight + offsetY
          _bottomBounds.PosX = selLeft + offsetX
          _bottomBounds.Height = 1
          _bottomBounds.Width = selWidth
          _leftBounds.PosY = selTop + offsetY
          _leftBounds.PosX = selLeft - 2 + offsetX
          _leftBounds.Height = selHeight
          _leftBounds.Width = 1
          _quaternaryVariable.PosY = selTop + offsetY
          _quaternaryVariable.PosX = selLeft + selWidth + offsetX
          _quaternaryVariable.Height = selHeight
          _quaternaryVariable.Width = 1
          ' With the example bounds, the highlight becomes Left 98, Top 48, Width 84, Height 34.
          PositionHighlight()
          ' The button sits above and left of the selection, clamped at 0. A 24-pixel button at
          ' selLeft 10 gives -14, which becomes 0.
          Dim buttonLeft As Integer = selLeft - _actionButton.Width
          If buttonLeft < 0 Then buttonLeft = 0
          _actionButton.Left = buttonLeft
          Dim buttonTop As Integer = selTop - _actionButton.Height
          If buttonTop < 0 Then buttonTop = 0
          _actionButton.Top = buttonTop
          ' The button is shown only when the window is not frozen and editing is enabled. The
          ' move handle appears only in display mode. In other cases the button keeps its current
          ' visibility.
          If Not AppContext.AppState.FormStates(WindowIndex).Frozen And AppContext.AppState.FormStates(WindowIndex).Modifica_Abilitata Then
            If AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione = MODALITA_COMUNICAZIONE_DISPLAY Then
              ShowMoveHandle(True)
              _actionButton.Visible = True
            ElseIf AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione = MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
              ShowMoveHandle(False)
              _actionButton.Visible = True
            End If
          End If
        Else
          HideActionButton()
        End If
      End If
    Else
      ' Without a change, count takes the existing list size, so the properties logic below still
      ' runs for an unchanged selection.
      count = PendingUpdates.Count
    End If
    If count > 0 Then
      ' The properties panel is never touched in calibration mode. Mode 2 always reloads and shows
      ' it. Mode 3 acts only when IsFormPending is set, and reloads only when the selection changed.
      If AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
        Select Case mode
          Case 2
            UiServices.MainForms.FormHost.frmProperties.ridefinisci_properties_da_controdamodificare(WindowIndex, noControls)
            FormManagement.FormManager.ShowProperties(WindowIndex, "")
          Case 3
            If AppContext.AppState.IsFormPending Then
              If changed Then UiServices.MainForms.FormHost.frmProperties.ridefinisci_properties_da_controdamodificare(WindowIndex, noControls)
              FormManagement.FormManager.ShowProperties(WindowIndex, AppContext.AppState.UP4TylrUED)
            End If
        End Select
      End If
    End If
  End Sub

  Public Sub DismissActionButton()
    ShowMoveHandle(False)
    _actionButton.Visible = False
  End Sub

  ''' <summary>
  ''' The event position is relative to _selectionBox, so adding its Left and Top turns it into
  ''' parent coordinates. For e.X 5 and Left 200, the result is 205.
  ''' </summary>
  Private Sub OnSelectorMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    If e.Button = MouseButtons.Left Then
      If Common.WindowManager.IsLocked And AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
        ApplySelection(AppContext2.AppContext.MainForm, _selectionBox.Left + e.X, _selectionBox.Top + e.Y)
      End If
    End If
  End Sub

  Private Sub OnSelectorMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    If Not _isReadOnly Then
      ' The marker follows the mouse only when the window is writable and locked, and not in
      ' calibration mode.
      If Common.WindowManager.IsLocked And AppContext.AppState.FormStates(WindowIndex).Sottomodalita_comunicazione <> MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
        MoveMarker(_selectionBox.Left + e.X, _selectionBox.Top + e.Y)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Holds a rectangle as four edges. HandleResize fills it but reads only the span from Top2 to
  ''' Bottom2.
  ''' </summary>
  Friend Structure EditArea

    Public Left2 As Integer ' x di partenza
    Public Top2 As Integer
    Public Right2 As Integer
    Public Bottom2 As Integer

  End Structure

  ''' <summary>
  ''' Snapshot of one selected control's key and custom size, used by RebuildSelection to tell
  ''' whether the selection changed.
  ''' </summary>
  Friend Structure PendingUpdate

    Public Key As String
    Public Size As Integer

  End Structure


  ''' <summary>
  ''' The frame placed by PositionHighlight around the top selection marker.
  ''' </summary>
  Private _highlightBox As MyPictureBox

#Region "display format"

  Public UseDisplayFormat As Boolean

#End Region

End Class
End Namespace
