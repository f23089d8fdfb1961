' Edits the layout of a device window's controls: it moves the selection marker, selects controls
' by area, by position off screen, by stacking or by data file name, sizes the child form to fit
' every control, and builds the editor's context menu. Controls are the entries of
' AppState.WinControls whose windowindex matches WindowIndex. GetControlBounds and IsWithinBounds
' find each one's live control by its MyKeyInCollection key and supply the geometry. The selection
' methods set Selected on those entries and then call RebuildSelection(3, False), except when a
' method runs in check-only mode. Each menu item stores its key in Tag, and OnMenuItemClick passes
' that key to HandlePopupCommand.
Imports CalneZa
Imports TalvaLor, DorroLio
Imports AppContext
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Takes unscaled coordinates and converts them through ScaleX/ScaleY before placing the box.
    ''' BringToFront comes first so the marker draws above the controls it overlaps.
    ''' </summary>
    Public Sub MoveMarker(ByVal newLeft As Integer, ByVal newTop As Integer)
        With Me
            ._selectionBox.BringToFront()
            ._selectionBox.Left = Common.WindowManager.ScaleX(newLeft + 0)
            ._selectionBox.Top = Common.WindowManager.ScaleY(newTop + 0)
            .SetTopMarkerVisible(True)
        End With
    End Sub

    ''' <summary>
    ''' Replaces this window's selection with the controls lying wholly inside the rectangle between
    ''' the two stored corner points. Corners may come in any order, because IsWithinBounds swaps
    ''' them. For example, corners (200,150) and (50,30) give the range 50..200 by 30..150, so a
    ''' 100x100 control at (60,40) ends at (160,140) and is selected. Controls of other windows are
    ''' left alone.
    ''' </summary>
    Public Sub SelectControlsInArea()
        Dim area As BoxCoordinates
        With area
            .Left2 = AppState.WindowStates(WindowIndex).X_Punto1_areasel
            .Top2 = AppState.WindowStates(WindowIndex).Y_Punto1_areasel
            .Right2 = AppState.WindowStates(WindowIndex).X_Punto2_areasel
            .Bottom2 = AppState.WindowStates(WindowIndex).Y_Punto2_areasel

            Dim dBoxAlignment As BoxCoordinates
            For Each o As CtrlWinClass In AppState.WinControls
                If o.windowindex = WindowIndex Then
                    ' A control that lies inside the area stays unselected unless editing is
                    ' enabled for this window or the user level is 1. Because `And` does not
                    ' short-circuit, IsWithinBounds runs for every control anyway.
                    If (IsWithinBounds(o, area, dBoxAlignment) And (AppState.WindowStates(WindowIndex).Modifica_Abilitata Or AppState.UserLevel = 1)) Then
                        o.Selected = True
                    Else
                        o.Selected = False
                    End If
                End If
            Next
        End With
        RebuildSelection(3, False)
    End Sub
    ''' <summary>
    ''' Grows the area, starting from the screen size minus the strip chart, until it covers every
    ''' control that extends past it, then sizes the form with fixed margins. With an 800x600
    ''' screen, a 100-pixel chart and one control ending at (900,450), the area becomes 900x500, so
    ''' the form becomes 916 wide and 500+100+38=638 high.
    ''' </summary>
    Public Sub ResizeChildForm()
        If ChildForm Is Nothing Then Exit Sub

        Dim boxdim As Boolean = False
        Dim area As BoxCoordinates
        Dim ctrlBox As BoxCoordinates
        With area
            .Top2 = 0
            .Left2 = 0
            .Right2 = Screen.Width - 0
            .Bottom2 = Screen.Height - StripChart.GetHeight() - 0
            For Each o As CtrlWinClass In AppState.WinControls
                If o.windowindex = WindowIndex Then
                    If (IsWithinBounds(o, area, ctrlBox)) = False Then
                        If ctrlBox.Right2 > .Right2 Then .Right2 = ctrlBox.Right2
                        If ctrlBox.Bottom2 > .Bottom2 Then .Bottom2 = ctrlBox.Bottom2
                    End If
                End If
            Next
            ' The DirectCast only succeeds if ChildForm's actual type matches the current
            ' MetroStyle setting. Otherwise it throws InvalidCastException.
            If Appearance.AppearanceSettings.MetroStyle = False Then
                DirectCast(ChildForm, MelriZa.ChildForm_NATIVE).Width = .Right2 + 16
                DirectCast(ChildForm, MelriZa.ChildForm_NATIVE).Height = .Bottom2 + StripChart.GetHeight() + 38
            Else
                DirectCast(ChildForm, MelriZa.ChildForm_METRO).Width = .Right2 + 16
                DirectCast(ChildForm, MelriZa.ChildForm_METRO).Height = .Bottom2 + StripChart.GetHeight() + 38
            End If
        End With
    End Sub
    ''' <summary>
    ''' Returns True if any control of this window is not wholly inside the visible area, which is
    ''' the screen minus the strip chart height, and stores that result in SomeControlsAreOutside.
    ''' With checkOnly the selection is untouched and the loop stops at the first outside control.
    ''' With checkNegative, a control with any negative edge takes the inside branch, so it is
    ''' deselected and not counted.
    ''' </summary>
    Public Function SelectOutsideControls(Optional checkOnly As Boolean = False, Optional checkNegative As Boolean = False) As Boolean
        SelectOutsideControls = False
        ' In the DA_DEFINIRE compact mode the flag is forced to False and the status strip icon is
        ' hidden, and the function returns False without scanning.
        If (GetDisplayMode() = Common.WindowManager.Compact.DA_DEFINIRE) Then
            AppState.WindowStates(WindowIndex).SomeControlsAreOutside = False
            If Me.Screen.Controls("info") IsNot Nothing Then
                DirectCast(Me.Screen.Controls("info"), StatusStrip).Items("outsidecontrolsimage").Visible = AppState.WindowStates(WindowIndex).SomeControlsAreOutside
                DirectCast(Me.Screen.Controls("info"), StatusStrip).Refresh()
                Me.Screen.Refresh()
            End If
            Exit Function
        End If
        ' For these calibration list types the function returns False at once and leaves both the
        ' selection and the stored flag as they were.
        If AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            Select Case AppState.WindowStates(WindowIndex).CalibrationListType
                Case 103, 104, 105, 110
                    Exit Function
                Case Else
            End Select
        End If

        Dim area As BoxCoordinates
        With area
            .Top2 = 0
            .Left2 = 0
            .Right2 = Screen.Width - 0
            .Bottom2 = Screen.Height - StripChart.GetHeight() - 0
            Dim dBoxAlignment As BoxCoordinates
            For Each o As CtrlWinClass In AppState.WinControls
                If o.windowindex = WindowIndex Then
                    Dim myoutsidecontrolsAlg As Boolean = False
                    If checkNegative Then
                        Dim tmp As BoxCoordinates = GetControlBounds(o)
                        If tmp.Top2 < 0 Or tmp.Left2 < 0 Or tmp.Bottom2 < 0 Or tmp.Right2 < 0 Then
                            myoutsidecontrolsAlg = True
                        End If
                    End If
                    ' For example, on a 800x500 area a control ending at right edge 820 fails
                    ' IsWithinBounds. When checkOnly is False it becomes selected and the result
                    ' turns True.
                    If myoutsidecontrolsAlg = True Or IsWithinBounds(o, area, dBoxAlignment) Then
                        If checkOnly = False Then o.Selected = False
                    Else
                        SelectOutsideControls = True
                        If checkOnly = False Then
                            o.Selected = True
                        Else
                            Exit For
                        End If
                    End If
                End If
            Next
        End With
        If checkOnly = False Then RebuildSelection(3, False)
        AppState.WindowStates(WindowIndex).SomeControlsAreOutside = SelectOutsideControls
    End Function

    ''' <summary>
    ''' Returns True if any control of this window lies wholly inside another control of the same
    ''' window, and stores the result in SomeControlsAreStacked. Only the inner control is selected.
    ''' For example, A at (0,0) sized 100x100 contains B at (10,10) sized 20x20, so B is selected
    ''' and A is not, unless A is itself contained in another control. Two controls with identical
    ''' bounds select each other. Every pair is compared, with no early exit even in check-only
    ''' mode.
    ''' </summary>
    Public Function SelectStackedControls(Optional checkOnly As Boolean = False) As Boolean
        SelectStackedControls = False
        If AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            Select Case AppState.WindowStates(WindowIndex).CalibrationListType
                Case 103, 104, 105, 110
                    Exit Function
                Case Else
            End Select
        End If
        ' This clears Selected on every entry in the collection, including controls of other
        ' windows, before the pairs are compared.
        For Each o As CtrlWinClass In AppState.WinControls
            If checkOnly = False Then o.Selected = False
        Next
        Dim dBoxAlignment As BoxCoordinates
        Dim mWinActive As BoxCoordinates
        For Each o As CtrlWinClass In AppState.WinControls
            If o.windowindex = WindowIndex Then
                ' If the live control is not found, the outer box stays at its default value. In
                ' that case only a zero-sized control at the origin can count as inside it.
                mWinActive = GetControlBounds(o)
                For Each o1 As CtrlWinClass In AppState.WinControls
                    If o1.windowindex = WindowIndex And o1.MyKeyInCollection <> o.MyKeyInCollection Then
                        If IsWithinBounds(o1, mWinActive, dBoxAlignment) Then
                            SelectStackedControls = True
                            If checkOnly = False Then
                                o1.Selected = True
                            End If
                        End If
                    End If
                Next
            End If
        Next
        If checkOnly = False Then RebuildSelection(3, False)

        AppState.WindowStates(WindowIndex).SomeControlsAreStacked = SelectStackedControls
    End Function
    ''' <summary>
    ''' Selects controls whose DbMisCompleto_get path, without folder or extension, equals fileName
    ''' regardless of case. For example, "C:\data\Engine.db" yields "ENGINE" and matches "engine".
    ''' Controls with tipo 1 or an empty path keep their previous Selected value.
    ''' </summary>
    Public Sub SelectByFileName(ByVal fileName As String)
        For Each ctrl As CtrlWinClass In AppState.WinControls
            If ctrl.windowindex = WindowIndex Then
                If ctrl.tipo <> 1 Then
                    If ctrl.DbMisCompleto_get() <> "" Then
                        Dim mytmp As String = UCase(System.IO.Path.GetFileNameWithoutExtension(ctrl.DbMisCompleto_get()))
                        If mytmp.ToUpper = fileName.ToUpper Then
                            ctrl.Selected = True
                        Else
                            ctrl.Selected = False
                        End If
                    End If
                End If
            End If
        Next
        RebuildSelection(3, False)
    End Sub
    ''' <summary>
    ''' Fills positions with each matching control's tmp_alignment box as x, y, width and height,
    ''' plus its 1-based collection index. Selected controls are taken only when selectedOnly is
    ''' set. The function returns the last filled index, which is count−1, or −1 when nothing
    ''' matched; in that case positions keeps its full initial length with unset entries. If both
    ''' sort flags are set, the left-middle sort sets the final order. Array.Sort is not stable, so
    ''' the earlier top order is not kept as a tie-breaker.
    ''' </summary>
    Private Function CollectSortedPositions(ByVal sortByLeftMiddle As Boolean, ByVal sortByTop As Boolean, ByVal selectedOnly As Boolean, ByRef positions As MelriZa.PositionAndSize(), ByVal controls As Microsoft.VisualBasic.Collection) As Integer
        Dim lastIndex As Integer = -1
        ReDim positions(controls.Count - 1)
        For index As Integer = 1 To controls.Count
            With CType(controls(index), CtrlWinClass)
                If .windowindex = WindowIndex Then
                    If .Selected Or selectedOnly = False Then
                        lastIndex = lastIndex + 1
                        positions(lastIndex) = New MelriZa.PositionAndSize(.tmp_alignment_x1, .tmp_alignment_y1, .tmp_alignment_x2 - .tmp_alignment_x1, .tmp_alignment_y2 - .tmp_alignment_y1, index)
                    End If
                End If
            End With
        Next

        If lastIndex = -1 Then Return lastIndex
        ReDim Preserve positions(lastIndex)

        If (sortByTop) Then
            Array.Sort(positions, New MelriZa.PositionComparerTop)
        End If

        If (sortByLeftMiddle) Then
            Array.Sort(positions, New MelriZa.PositionComparerLeftMiddle)
        End If

        Return lastIndex
    End Function
    ''' <summary>
    ''' Returns the live control's edges, with bottom and right computed as top+height and
    ''' left+width. If the key is not found, it returns a default BoxCoordinates value.
    ''' </summary>
    Private Function GetControlBounds(ByVal ctrl As CtrlWinClass) As BoxCoordinates
        Dim found As Boolean
        Dim ctl As New Control
        TryGetControl(ctrl.MyKeyInCollection, found, ctl)
        If found Then
            With GetControlBounds
                .Top2 = ctl.Top
                .Left2 = ctl.Left
                .Bottom2 = ctl.Top + ctl.Height
                .Right2 = ctl.Left + ctl.Width
            End With
        End If
    End Function
    ''' <summary>
    ''' Tests whether the control lies wholly inside the area. Edges are inclusive: for an area
    ''' whose right edge is 100, a control at left 90 with width 10 ends at 100 and still counts as
    ''' inside. Inverted area corners are swapped first. ctrlBox is written only when the control is
    ''' found; otherwise it keeps the value the caller passed in.
    ''' </summary>
    Private Function IsWithinBounds(ByVal ctrl As CtrlWinClass, ByVal area As BoxCoordinates, ByRef ctrlBox As BoxCoordinates) As Boolean
        Dim ctlLeft, ctlTop, ctlRight, ctlBottom As Integer, areaLeft, areaTop, areaRight, areaBottom As Integer
        Dim found As Boolean
        Dim ctl As New Control
        TryGetControl(ctrl.MyKeyInCollection, found, ctl)
        If found Then
            ctlTop = ctl.Top
            ctlLeft = ctl.Left
            ctlBottom = ctl.Top + ctl.Height
            ctlRight = ctl.Left + ctl.Width

            ctrlBox.Left2 = ctlLeft
            ctrlBox.Top2 = ctlTop
            ctrlBox.Right2 = ctlRight
            ctrlBox.Bottom2 = ctlBottom

            areaTop = area.Top2
            areaLeft = area.Left2
            areaBottom = area.Bottom2
            areaRight = area.Right2
            If areaLeft > areaRight Then swap(areaLeft, areaRight)
            If areaTop > areaBottom Then swap(areaTop, areaBottom)
            If ctlTop >= areaTop And ctlBottom <= areaBottom And ctlLeft >= areaLeft And ctlRight <= areaRight Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Name and Tag both hold the key, so the separator can be looked up by name. No click handler
    ''' is attached.
    ''' </summary>
    Public Function AddSeparatorItem(ByVal items As ToolStripItemCollection, ByVal itemName As String) As ToolStripSeparator
        Dim separator As New ToolStripSeparator
        separator.Tag = itemName
        separator.Name = itemName

        items.Add(separator)
        Return separator
    End Function

    ''' <summary>
    ''' The caption comes from the language data for the "frmWinEditor" section in the current
    ''' language. Tag keeps the untranslated key that OnMenuItemClick dispatches. The font keeps its
    ''' family, takes the custom size, and the click handler is attached on every call, including
    ''' for items that only open a submenu.
    ''' </summary>
    Public Function AddMenuItem(ByVal items As ToolStripItemCollection, ByVal itemName As String) As ToolStripMenuItem
        Dim s As String = ""
        s = GetMenuItem(AppContext2.AppContext.LanguageData, "frmWinEditor", AppState.LanguageName, itemName, "", Nothing, False)
        Dim x As New ToolStripMenuItem(s)
        x.Tag = itemName
        x.Name = itemName

        x.Font = New Font(x.Font.FontFamily.Name, GetCustomFontSize())
        items.Add(x)
        AddHandler x.Click, AddressOf OnMenuItemClick
        Return x
    End Function

    ''' <summary>
    ''' Clears the context menu and rebuilds it. The order of the calls below is the order shown to
    ''' the user, and the separators divide it into groups. Every item is created anew, so the click
    ''' handlers are attached to the new items only.
    ''' </summary>
    Public Sub BuildContextMenu()
        Screen.ContextMS.Items.Clear()

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_TEXT")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_MEASURE")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_LED")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_POT")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_GAUGE")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_MEMORYADDRESS")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_MEMORYDUMP")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONVALUE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONCURVE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONMAP")

        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_ADD")

        Dim mySelect As ToolStripMenuItem
        mySelect = New ToolStripMenuItem
        ' Select is the parent item, and the following items go into its dropdown instead of the
        ' top-level menu.
        mySelect = AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SELECT")
        AddMenuItem(mySelect.DropDownItems, "WINEDITOR_POPUP_SELECTALL")
        AddMenuItem(mySelect.DropDownItems, "WINEDITOR_POPUP_SELECTBYDEVICE")
        AddMenuItem(mySelect.DropDownItems, "WINEDITOR_POPUP_SELECTBYFACTORYNAME")
        AddMenuItem(mySelect.DropDownItems, "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE")
        AddMenuItem(mySelect.DropDownItems, "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_DELETE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_COPY")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_MOVE")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_RESIZEWINDOW")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_ALIGN_SELECTION")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_ALIGNX")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_ALIGNY")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_REDIM")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SIZERESET")
        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_EDIT")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_RESET_PROPERTIES")
        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_DATABASE")

        Dim myItem As ToolStripMenuItem = AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_UNDO")
        ' The shortcut is set after creation because AddMenuItem only sets caption, tag, name and
        ' font.
        myItem.ShortcutKeys = Keys.Control + Keys.Z
        myItem = AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_REDO")
        myItem.ShortcutKeys = Keys.Control + Keys.Y
        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_REDO")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_ENABLE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_PROPERTIES")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_RGBCOLOR")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGHANDLING")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGVALUELIST")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEND_TO_CHART")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SORT")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_LOGENABLE")
        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_GENERAL")

        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_INFO")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_CONTAINER_PROPERTIES")

        AddSeparatorItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_INFO")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SAVE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AS")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AND_FREEZE")
        AddMenuItem(Screen.ContextMS.Items, "WINEDITOR_POPUP_EXIT")

    End Sub
    ''' <summary>
    ''' Repaints the main form and the screen, then passes the clicked item's Tag key to
    ''' HandlePopupCommand. Separators never reach this handler because AddSeparatorItem attaches
    ''' none.
    ''' </summary>
    Public Sub OnMenuItemClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim menuItem As ToolStripItem = DirectCast(sender, ToolStripItem)
        AppContext2.AppContext.MainForm.Refresh()
        Me.Screen.Refresh()
        HandlePopupCommand(CStr(menuItem.Tag))


    End Sub

End Class
End Namespace
