' Selection, layout and context-menu logic for the display editor, all working on the controls
' cached in ControlCache(FormIndex) and the flags in FormStates(FormIndex). Area selection, window
' fitting, outside detection and stacking detection all rely on IsWithinBounds, which looks up the
' live control by its collection key and tests whether it lies fully inside a rectangle. Each
' selection method sets the Selected flags first and then calls RefreshSelection(3, False) once at
' the end. The context menu is rebuilt by BuildContextMenu. AddMenuItem stores each item's key in
' Tag, and OnMenuItemClick hands that key to HandlePopupCommand.
Imports TalvaLor
Imports TalvaLor.ECTBaseClass
Imports TalvaLor.CollectionModule
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports GallaNor.FilesModule
Imports CalneZa.EvneZa
Imports TalvaLor.SendMessagesModule
Imports TalvaLor.CollectionWinModule
Imports TalvaLor.TimingsModule
Imports TalvaLor.GlobVar_storage
Imports CalneZa.FontModule
Imports DevComponents.DotNetBar.SuperGrid
Imports Nevron
Imports Nevron.Presentation
Imports App.DeviceStatus
Imports MelriZaCommon

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Places the marker picture box on top of the other controls, snapped to the grid through
    ''' CalibrationTools, and then shows it.
    ''' </summary>
    Public Sub MoveMarker(ByVal x As Integer, ByVal y As Integer)
        FrontPictureBox.BringToFront()
        FrontPictureBox.Left = CalibrationTools.SnapToNearestEightMultiple(x + 0)
        FrontPictureBox.Top = CalibrationTools.SnapToNearestEightValue(y + 0)
        SetFrontPictureVisible(True)
    End Sub
    ''' <summary>
    ''' Selects the controls that lie completely inside the rectangle spanned by the two stored
    ''' area-selection points, and deselects all the others.
    ''' </summary>
    Public Sub SelectInArea()
        Dim selectionArea As ControlBounds
        Dim ctrlBounds As ControlBounds

        ' The two points may be stored in any corner order, because IsWithinBounds swaps them into
        ' ascending order before testing.
        selectionArea.Left = FormStates(FormIndex).X_Punto1_areasel
        selectionArea.Top = FormStates(FormIndex).Y_Punto1_areasel
        selectionArea.Right = FormStates(FormIndex).X_Punto2_areasel
        selectionArea.Bottom = FormStates(FormIndex).Y_Punto2_areasel


        For Each ctrl As CtrlWinClass In ControlCache(FormIndex).Values
            ' A control is selected only if it is fully enclosed and either editing is enabled or
            ' PrintQuality is 1. Otherwise it falls through and is deselected. Controls that
            ' cannot be resolved by key are also deselected.
            If (IsWithinBounds(ctrl, selectionArea, ctrlBounds) And (FormStates(FormIndex).Modifica_Abilitata Or PrintQuality = 1)) Then
                ctrl.Selected = True
                Continue For
            End If
            ctrl.Selected = False
        Next

        Call RefreshSelection(3, False)
    End Sub
    ''' <summary>
    ''' Grows the child form so that every control fits. The visible content area is the starting
    ''' extent, and Right and Bottom are pushed out to the far edge of any control that sticks out.
    ''' For example, with an 800x600 panel and a 22-pixel status bar, the start is 800x578. A
    ''' control ending at x=950 raises Right to 950, so the form becomes 966 wide and 578+22+38=638
    ''' tall. The extent is only ever enlarged, never shrunk.
    ''' </summary>
    Public Sub FitChildFormToControls()
        Dim outsized_required As ControlBounds
        Dim ctrlBounds As ControlBounds
        Dim resized As Boolean

        If ChildForm Is Nothing Then Exit Sub

        resized = False

        outsized_required.Left = 0
        outsized_required.Top = 0
        outsized_required.Right = ContentPanel.Width - 0
        ' The status bar height is taken off here and added back when the form height is set, so
        ' controls are measured against the usable area only.
        outsized_required.Bottom = ContentPanel.Height - ChartPane.GetStatusBarHeight() - 0
        For Each ctrl As CtrlWinClass In ControlCache(FormIndex).Values
            If (Not IsWithinBounds(ctrl, outsized_required, ctrlBounds)) Then
                If ctrlBounds.Right > outsized_required.Right Then outsized_required.Right = ctrlBounds.Right
                If ctrlBounds.Bottom > outsized_required.Bottom Then outsized_required.Bottom = ctrlBounds.Bottom
            End If
        Next

        ' The child form is one of two concrete form classes, depending on the active style. The
        ' same sizes are applied to whichever one it is.
        If ActiveWindowProvider.IsMetroStyle Then
            DirectCast(ChildForm, MelriZa.ChildForm_METRO).Width = (outsized_required.Right + 16)
            DirectCast(ChildForm, MelriZa.ChildForm_METRO).Height = (outsized_required.Bottom + ChartPane.GetStatusBarHeight() + 38)
        Else
            DirectCast(ChildForm, MelriZa.ChildForm_NATIVE).Width = (outsized_required.Right + 16)
            DirectCast(ChildForm, MelriZa.ChildForm_NATIVE).Height = (outsized_required.Bottom + ChartPane.GetStatusBarHeight() + 38)
        End If

        ' A check-only pass refreshes the SomeControlsAreOutside flag after resizing, without
        ' touching the selection.
        Call UpdateOutsideControls(True, False)

    End Sub
    ''' <summary>
    ''' Reports whether any control lies outside the usable content area and stores the result in
    ''' SomeControlsAreOutside. When checkOnly is False, it also selects exactly the outside
    ''' controls and refreshes the selection. When checkOnly is True, it stops at the first outside
    ''' control and leaves the selection as it is.
    ''' </summary>
    Public Function UpdateOutsideControls(Optional checkOnly As Boolean = False, Optional checkNegative As Boolean = False) As Boolean
        Dim outsized_available As ControlBounds
        Dim ctrlBounds As ControlBounds
        Dim found As Boolean = False
        Dim listType As Integer

        ' In the multi-display case there is no outside check. The flag is cleared, the
        ' status-strip indicator is hidden if the strip exists, and the method returns False.
        If ResolveKind() = CalibrationTools.LoadStatus.MultiDisplay Then

            FormStates(FormIndex).SomeControlsAreOutside = False

            If (ContentPanel.Controls("info") Is Nothing = False) Then

                DirectCast(ContentPanel.Controls("info"), StatusStrip).Items("outsidecontrolsimage").Visible = FormStates(FormIndex).SomeControlsAreOutside
                DirectCast(ContentPanel.Controls("info"), StatusStrip).Refresh()
                ContentPanel.Refresh()

            End If

            Return False

        Else

            ' In calibration sub-mode with list type 104 or 105, the method returns False straight
            ' away, before any flag is written.
            If FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                listType = FormStates(FormIndex).CalibrationListType
                If (listType = 104) OrElse (listType = 105) Then
                    Return False
                End If
            End If


            outsized_available.Left = 0
            outsized_available.Top = 0
            outsized_available.Right = ContentPanel.Width - 0
            outsized_available.Bottom = ContentPanel.Height - ChartPane.GetStatusBarHeight() - 0
            For Each gck As CtrlWinClass In ControlCache(FormIndex).Values
                Dim fuori_dimensioni As Boolean = False
                If checkNegative Then
                    ctrlBounds = GetControlBounds(gck)
                    If (ctrlBounds.Left < 0 Or ctrlBounds.Right < 0 Or ctrlBounds.Top < 0 Or ctrlBounds.Bottom < 0) Then fuori_dimensioni = True
                End If
                ' The plain Or evaluates IsWithinBounds for every control, so ctrlBounds is always
                ' refreshed for that control when it can be resolved.
                If (fuori_dimensioni) Or IsWithinBounds(gck, outsized_available, ctrlBounds) Then
                    If checkOnly = False Then
                        gck.Selected = False
                    End If
                Else
                    found = True
                    If checkOnly = False Then
                        gck.Selected = True
                    Else
                        Exit For
                    End If
                End If
            Next
            ' The selection is repainted only when it was actually changed.
            If checkOnly = False Then
                Call RefreshSelection(3, False)
            End If
            FormStates(FormIndex).SomeControlsAreOutside = found
            Return found
        End If
    End Function
    ''' <summary>
    ''' Detects controls that lie completely inside another control's rectangle and stores the
    ''' result in SomeControlsAreStacked. Every ordered pair is compared, so the cost grows with the
    ''' square of the control count. Unlike UpdateOutsideControls, checkOnly does not stop the scan
    ''' early. It only prevents the selection from being changed.
    ''' </summary>
    Public Function UpdateStackedControls(Optional checkOnly As Boolean = False) As Boolean
        Dim itemBounds As ControlBounds
        Dim found As Boolean
        Dim listType As Integer

        found = False

        If FormStates(FormIndex).Sottomodalita_comunicazione = MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
            listType = FormStates(FormIndex).CalibrationListType
            If (listType = 104) OrElse (listType = 105) Then
                Return False
            End If
        End If

        ' All selections are cleared first, so afterwards only the enclosed controls remain
        ' selected.
        For Each gck As CtrlWinClass In ControlCache(FormIndex).Values
            If checkOnly = False Then
                gck.Selected = False
            End If
        Next

        For Each item1 As CtrlWinClass In ControlCache(FormIndex).Values
            itemBounds = GetControlBounds(item1)
            For Each item2 As CtrlWinClass In ControlCache(FormIndex).Values
                ' Pairs are compared by collection key, so a control is never tested against
                ' itself. If two controls have identical bounds, each one encloses the other, so
                ' both get selected.
                If item2.MyKeyInCollection <> item1.MyKeyInCollection Then
                    ' Nothing is passed for the output bounds because only the containment result
                    ' matters here.
                    If (IsWithinBounds(item2, itemBounds, Nothing)) Then
                        found = True
                        If checkOnly = False Then
                            item2.Selected = True
                        End If
                    End If
                End If
            Next
        Next
        If checkOnly = False Then
            Call RefreshSelection(3, False)
        End If
        FormStates(FormIndex).SomeControlsAreStacked = found
        Return found
    End Function
    ''' <summary>
    ''' Selects the controls whose database file name, without folder or extension, matches
    ''' fileName, ignoring case. For example, a path ending in Engine.db matches "engine". Controls
    ''' of tipo 1, and controls with an empty database path, keep whatever selection they already
    ''' had.
    ''' </summary>
    Public Sub SelectByDatabaseFile(ByVal fileName As String)
        For Each gck As CtrlWinClass In ControlCache(FormIndex).Values
            If gck.tipo <> 1 Then
                If gck.DbMisCompleto_get() <> "" Then
                    Dim t1 As String
                    t1 = UCase(System.IO.Path.GetFileNameWithoutExtension(gck.DbMisCompleto_get))
                    If t1.ToUpper = fileName.ToUpper Then
                        gck.Selected = True
                    Else
                        gck.Selected = False
                    End If
                End If
            End If
        Next
        Call RefreshSelection(3, False)
    End Sub
    ''' <summary>
    ''' Copies the stored alignment rectangles of the chosen controls into positions and returns the
    ''' index of the last entry. The return value is -1 if no control qualified, or count-1
    ''' otherwise. For example, 5 controls with 2 selected gives 1 and an array of length 2. Each
    ''' entry stores its index l in the controls list, so callers can map a sorted entry back to its
    ''' control.
    ''' </summary>
    Private Function BuildSortedPositions(ByVal sortLeftMiddle As Boolean, ByVal sortTop As Boolean, ByVal selectedOnly As Boolean, ByRef positions As MelriZa.PositionAndSize(), ByVal controls As System.Collections.Generic.List(Of CtrlWinClass)) As Integer
        Dim stop_index As Integer
        Dim l As Integer

        stop_index = -1
        'dimensione massima
        ReDim positions(controls.Count - 1)
        For l = 0 To controls.Count - 1
            With controls.Item(l)
                If .Selected Or Not selectedOnly Then
                    stop_index = stop_index + 1
                    ' Width and height are derived as x2-x1 and y2-y1 from the temporary alignment
                    ' fields, not from the live control.
                    positions(stop_index) = New MelriZa.PositionAndSize(.tmp_alignment_x1, .tmp_alignment_y1, .tmp_alignment_x2 - .tmp_alignment_x1, .tmp_alignment_y2 - .tmp_alignment_y1, l)
                End If
            End With
        Next
        ' When nothing qualifies, the array is returned at its worst-case size without being
        ' filled or sorted, so callers must check for -1.
        If stop_index = -1 Then
            Return stop_index
        End If
        'ridimensiono alla dimensione minima necessaria
        ReDim Preserve positions(stop_index)
        'ordino
        If sortTop Then
            Dim myComparertop As MelriZa.PositionComparerTop = New MelriZa.PositionComparerTop
            Array.Sort(positions, myComparertop)
        End If
        If sortLeftMiddle Then
            Dim myComparerbottom As MelriZa.PositionComparerLeftMiddle = New MelriZa.PositionComparerLeftMiddle
            Array.Sort(positions, myComparerbottom)
        End If
        Return stop_index
    End Function

    ''' <summary>
    ''' Returns the live control's top, left, bottom and right edges. If the key does not resolve to
    ''' a control, the structure is returned with its default values.
    ''' </summary>
    Private Function GetControlBounds(ByVal item As CtrlWinClass) As ControlBounds
        Dim controlPositionAndSize As ControlBounds
        Dim esiste As Boolean
        Dim a1 As System.Windows.Forms.Control = New System.Windows.Forms.Control

        Call TryGetControl(item.MyKeyInCollection, esiste, a1)

        If esiste Then
            controlPositionAndSize.Top = a1.Top
            controlPositionAndSize.Left = a1.Left
            controlPositionAndSize.Bottom = a1.Top + a1.Height
            controlPositionAndSize.Right = a1.Left + a1.Width
        End If
        Return controlPositionAndSize
    End Function
    ''' <summary>
    ''' Returns True only when the control resolved from item1's key lies fully inside the rectangle
    ''' item2, with the edges counted as inside. As a side effect, the control's own edges are
    ''' written into item3, which FitChildFormToControls reads even when the result is False. If the
    ''' key does not resolve, item3 is left untouched and the result is False.
    ''' </summary>
    Private Function IsWithinBounds(ByVal item1 As CtrlWinClass, ByVal item2 As ControlBounds, ByRef item3 As ControlBounds) As Boolean
        Dim topPosition As Integer
        Dim leftPosition As Integer
        Dim bottomPosition As Integer
        Dim rightPosition As Integer
        Dim y1 As Integer
        Dim x1 As Integer
        Dim y2 As Integer
        Dim x2 As Integer
        Dim esiste As Boolean
        Dim a1 As System.Windows.Forms.Control = New System.Windows.Forms.Control

        Call TryGetControl(item1.MyKeyInCollection, esiste, a1)

        If esiste Then
            topPosition = a1.Top
            leftPosition = a1.Left
            bottomPosition = a1.Top + a1.Height
            rightPosition = a1.Left + a1.Width

            item3.Left = leftPosition
            item3.Top = topPosition
            item3.Right = rightPosition
            item3.Bottom = bottomPosition

            y1 = item2.Top
            x1 = item2.Left
            y2 = item2.Bottom
            x2 = item2.Right

            'swap su orizzontale
            If x1 > x2 Then
                swap(x1, x2)
            End If
            'swap su verticale
            If y1 > y2 Then
                swap(y1, y2)
            End If
            If (topPosition >= y1 And bottomPosition <= y2 And leftPosition >= x1 And rightPosition <= x2) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Adds a separator keyed by itemKey. Because Name is set, the separator can be found in the
    ''' collection by that key. It gets no click handler.
    ''' </summary>
    Public Function AddMenuSeparator(ByVal items As System.Windows.Forms.ToolStripItemCollection, ByVal itemKey As String) As System.Windows.Forms.ToolStripSeparator
        Dim separator As System.Windows.Forms.ToolStripSeparator
        Dim newSeparator As System.Windows.Forms.ToolStripSeparator = New System.Windows.Forms.ToolStripSeparator

        newSeparator.Tag = itemKey
        newSeparator.Name = itemKey
        separator = newSeparator

        items.Add(separator)

        Return (separator)
    End Function

    ''' <summary>
    ''' Creates a menu item whose text is looked up by key for the editor form and the current
    ''' operator. The found flag returned by the lookup is not checked. The key is stored in Tag for
    ''' dispatch and in Name for lookup.
    ''' </summary>
    Public Function AddMenuItem(ByVal items As System.Windows.Forms.ToolStripItemCollection, ByVal itemKey As String) As System.Windows.Forms.ToolStripMenuItem

        Dim menuText As String = ""
        Dim itemFound As Boolean = False
        menuText = EvneZa.GetMenuItem(AppContext.AppContext.LanguageData, "frmWinEditor", OperatorName, itemKey, "", Nothing, itemFound)
        Dim menuItem As System.Windows.Forms.ToolStripMenuItem
        Dim newItem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(menuText)

        newItem.Tag = itemKey
        newItem.Name = itemKey

        menuItem = newItem

        ' The font keeps the default family, but its size is scaled to the current ZoomFactor.
        menuItem.Font = New Drawing.Font(menuItem.Font.FontFamily.Name, FontModule.GetCustomFontSize(ZoomFactor))

        items.Add(menuItem)

        ' Every item gets the click handler, including items that open submenus such as the select
        ' entry, so clicking a submenu parent also dispatches its own key.
        AddHandler menuItem.Click, AddressOf OnMenuItemClick

        Return (menuItem)

    End Function
    ''' <summary>
    ''' Rebuilds the editor context menu from scratch. The order of the calls here is the order in
    ''' which the items appear.
    ''' </summary>
    Public Sub BuildContextMenu()

        ' Clearing the items first means repeated calls replace the menu instead of adding
        ' duplicate entries.
        ContentPanel.ContextMS.Items.Clear()

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_TEXT")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEASURE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_LED")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_POT")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_GAUGE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEMORYADDRESS")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MEMORYDUMP")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONVALUE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONCURVE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CALIBRATIONMAP")
        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_ADD")

        Dim tsmi As ToolStripMenuItem = New ToolStripMenuItem
        ' The select entry becomes a submenu parent, and the five entries that follow are added to
        ' its drop-down instead of the top level.
        tsmi = AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SELECT")
        AddMenuItem(tsmi.DropDownItems, "WINEDITOR_POPUP_SELECTALL")
        AddMenuItem(tsmi.DropDownItems, "WINEDITOR_POPUP_SELECTBYDEVICE")
        AddMenuItem(tsmi.DropDownItems, "WINEDITOR_POPUP_SELECTBYFACTORYNAME")
        AddMenuItem(tsmi.DropDownItems, "WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE")
        AddMenuItem(tsmi.DropDownItems, "WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_DELETE")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_COPY")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_MOVE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RESIZEWINDOW")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGN_SELECTION")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGNX")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ALIGNY")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_REDIM")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SIZERESET")

        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_EDIT")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RESET_PROPERTIES")

        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_DATABASE")

        Dim toolstrip_tmp As ToolStripMenuItem

        toolstrip_tmp = AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_UNDO")
        ' The undo and redo entries also display and carry the Ctrl+Z and Ctrl+Y shortcuts.
        toolstrip_tmp.ShortcutKeys = Keys.Control Or Keys.Z

        toolstrip_tmp = AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_REDO")
        toolstrip_tmp.ShortcutKeys = Keys.Control Or Keys.Y

        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_REDO")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_ENABLE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_PROPERTIES")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_RGBCOLOR")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGHANDLING")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAMPLINGVALUELIST")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEND_TO_CHART")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SORT")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_LOGENABLE")

        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_GENERAL")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_INFO")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_CONTAINER_PROPERTIES")

        AddMenuSeparator(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SEPARATOR_UNDO_INFO")

        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AS")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_SAVE_AND_FREEZE")
        AddMenuItem(ContentPanel.ContextMS.Items, "WINEDITOR_POPUP_EXIT")

    End Sub
    ''' <summary>
    ''' Common click handler for all context-menu items. The sender's Tag holds the key that
    ''' AddMenuItem assigned.
    ''' </summary>
    Public Sub OnMenuItemClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim clickedItem As System.Windows.Forms.ToolStripItem = DirectCast(sender, System.Windows.Forms.ToolStripItem)

        ' The main form and the content panel are both repainted before the command runs.
        AppContext.AppContext.MainForm.Refresh()

        ContentPanel.Refresh()
        HandlePopupCommand(CStr(clickedItem.Tag))
    End Sub
End Class
End Namespace
