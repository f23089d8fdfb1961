' Drives one display-editor form, chosen by FormIndex. It decides which cached controls get their
' device variables read, keeps the LineConfigs table of line entries, builds the "info" status
' strip and creates the editing overlays. ReadAllControls walks the LineConfigs labels and calls
' ReadControls for each one, and ReadControls filters ControlCache(FormIndex) against the same
' labels through each control's CommIdListIndex. BuildStatusBar and SetArrayMovimento both reset
' LineConfigs to a single slot, and AddControlEntry grows it again, so entries added before either
' reset are lost. SetArrayMovimento creates _loadingPicture, which UpdateErrorHighlight reads, so
' it has to run first.
Imports TalvaLor
Imports CalneZa
Imports MelriZa
Imports MelriZaCommon
Imports App.DeviceStatus
Imports App.KnobControl

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Marks each qualifying control for continuous reading and hands it to
    ''' ResolveChannelAddresses. A control qualifies only if it is updatable, its tipo is not 1, and
    ''' it has a base name whose device variable has a valid static table address. It must also meet
    ''' one of two further tests: this is not a low-priority pass and the variable is not
    ''' ElfOriented, or its address is still unresolved and its source is readable. Both counters
    ''' start at 0, and only the resolve call receives them.
    ''' </summary>
    Public Function ReadControls(ByVal subset As String, ByVal lowpriority As Boolean) As Integer
        Dim IsOk As Boolean
        Dim numetichette As Integer
        Dim numetichettelette As Integer
        Dim Dev As String = ""
        Dim ElapsedTime As Long
        Dim TotalVarNum As Integer

        TotalVarNum = 0
        numetichette = 0
        numetichettelette = 0
        ElapsedTime = My.Computer.Clock.TickCount

        For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            If ctrl.CtrlAggiornabile Then
                If ctrl.tipo <> 1 Then
                    If ctrl.DbMisBasePuro_get() <> "" Then
                        'Runtime Native
                        If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() Then
                            'If want or device criticity is not Residente and variable is elettable
                            If (Not lowpriority And Not AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get()).ElfOriented) Or (Not ctrl.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) And Not ctrl.VarAddressAndSize.VarSource.Illeggibile()) Then
                                ' An absent or empty subset selects every qualifying control.
                                ' Otherwise the control's line label, found through
                                ' CommIdListIndex, must equal subset ignoring case, so "Line1"
                                ' matches "LINE1".
                                If IsNothing(subset) Then
                                    IsOk = True
                                ElseIf subset = "" Then
                                    IsOk = True
                                Else
                                    IsOk = LineConfigs(ctrl.CommIdListIndex).label.ToUpper = subset.ToUpper
                                End If

                                If IsOk Then
                                    ' Continuous reading is set, and the last result cleared, only
                                    ' for the controls read in this pass.
                                    ctrl.SettaLetturaContinua()
                                    ctrl.RisultatoUltimaLettura = False
                                    Call ApplicationRuntime.PollingModule.ResolveChannelAddresses(FormIndex, ctrl, TotalVarNum, numetichettelette)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        ' The order of the tests gives 2 precedence: a pass with TotalVarNum still 0 returns 2
        ' even when numetichettelette is above 0; otherwise any numetichettelette above 0 gives 1.
        If TotalVarNum = 0 Then
            Return 2
        ElseIf numetichettelette > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns False at the first matching control whose tipo is not 1 and whose address is still
    ''' unresolved while its source is readable. It returns True otherwise, including when the form
    ''' has no cache entry or its cache is Nothing. Unlike ReadControls, it matches subset against
    ''' the base name, not the line label, and the comparison is case sensitive.
    ''' </summary>
    Public Function AllControlsValid(ByVal subset As String) As Boolean
        If MelriZaCommonModule.ControlCache.ContainsKey(FormIndex) Then
            If MelriZaCommonModule.ControlCache(FormIndex) IsNot Nothing Then
                For Each ctrl As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    ' VB string equality treats Nothing as "", so a Nothing subset also matches
                    ' every control, and Or evaluates both sides.
                    If subset = "" Or subset = ctrl.DbMisBasePuro_get() Then
                        If ctrl.tipo <> 1 Then
                            If Not ctrl.VarAddressAndSize.AddressIsOk(MelriZaCommonModule.IsGridVisible) And Not ctrl.VarAddressAndSize.VarSource.Illeggibile() Then
                                Return False
                            End If
                        End If
                    End If
                Next
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Reads each line label in LineConfigs starting from index 1, so slot 0 is never read, and
    ''' merges the ReadControls codes into one result. A result of 3 means no label reached
    ''' ReadControls. onlyE is passed on as the low-priority flag. ResetDevices runs for every
    ''' non-empty matching label, including labels whose static table address is not OK.
    ''' </summary>
    Public Function ReadAllControls(Optional ByVal subset As String = "", Optional ByVal onlyE As Boolean = False) As Integer
        Dim result As Integer = 3
        For j = 1 To UBound(LineConfigs)
            Dim current As String = LineConfigs(j).label
            If current <> "" Then
                If subset = "" Or current.ToUpper = subset.ToUpper Then
                    If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(current).StaticTableStartAddress.IsOK Then
                        Dim opres As Integer = ReadControls(current, onlyE)
                        ' A pass returning 1 or 2 updates the knobs, drops pending selection items
                        ' and refreshes the selection before its code is merged.
                        Select Case opres
                            Case 1, 2
                                KnobController.UpdateKnobsInWindow(FormIndex)
                                If Not PendingItems Is Nothing Then PendingItems.Clear()
                                RefreshSelection(3, False)
                        End Select
                        ' Code 1 overrides everything, while 2 and 0 only replace the initial 3,
                        ' so whichever of them comes first wins. Codes 0 then 2 give 0, codes 2
                        ' then 0 give 2, and 0, 2, 1 give 1.
                        Select Case opres
                            Case 2
                                If result = 3 Then
                                    result = 2
                                End If
                            Case 1
                                result = 1
                            Case 0
                                If result = 3 Then
                                    result = 0
                                End If
                        End Select
                    End If
                    ResetDevices(current, onlyE)
                End If
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Returns the first LineConfigs index, counting from 0, whose label equals the control's base
    ''' name exactly, or -1 when none does.
    ''' </summary>
    Public Function getIndexObj(ByVal ctrl As CtrlWinClass) As Integer
        Dim j As Integer
        For j = 0 To UBound(LineConfigs)
            If LineConfigs(j).label = ctrl.DbMisBasePuro_get() Then
                Return j
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Same case-sensitive search for an arbitrary label; with duplicate labels the lowest index
    ''' wins.
    ''' </summary>
    Public Function FindIndexByName(ByVal label As String) As Integer
        Dim j As Integer
        For j = 0 To UBound(LineConfigs)
            If LineConfigs(j).label = label Then
                Return j
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Appends one entry by copying LineConfigs into an array one slot larger, so n additions cost
    ''' n copies. It returns the new index and also stores it as the form's CommIDListCount. After a
    ''' reset to LineConfigs(0), the first entry lands at index 1 and the count becomes 1, which
    ''' matches ReadAllControls starting at 1.
    ''' </summary>
    Public Function AddControlEntry(ByVal label As String, ByVal BackUpReadStatus As Integer) As Integer
        ReDim Preserve LineConfigs(UBound(LineConfigs) + 1)
        Dim i As Integer = UBound(LineConfigs)
        LineConfigs(i).label = label
        LineConfigs(i).BackUpReadStatus = BackUpReadStatus
        LineConfigs(i).IsVisible = True

        ' CShort throws OverflowException once the index passes 32767.
        MelriZaCommonModule.FormStates(FormIndex).CommIDListCount = CShort(i)

        Return i
    End Function

    ''' <summary>
    ''' Only the upper bound is tested, so an index past the end reports inactive, while a negative
    ''' index still reaches the array.
    ''' </summary>
    Public Function IsEntryActive(ByVal coll_index As Integer) As Boolean
        If coll_index <= UBound(LineConfigs) Then
            Return (LineConfigs(coll_index).IsVisible)
        Else
            Return (False)
        End If
    End Function

    ''' <summary>
    ''' Returns DisplayLabel, which SetAreaVarLabel sets. It is a separate field from label, which
    ''' the lookups and reads match on.
    ''' </summary>
    Public Function GetEntryLabel(ByVal coll_index As Integer) As String
        Return (LineConfigs(coll_index).DisplayLabel)

    End Function

    Public Sub SetAreaVarLabel(ByVal coll_index As Integer, ByVal label As String)
        LineConfigs(coll_index).DisplayLabel = label
    End Sub

    ''' <summary>
    ''' Returns the BackUpReadStatus stored by AddControlEntry.
    ''' </summary>
    Public Function GetEntryGroup(ByVal coll_index As Integer) As Integer
        Return (LineConfigs(coll_index).BackUpReadStatus)
    End Function

    ''' <summary>
    ''' Reuses the docked "info" StatusStrip or creates it, hiding its grip in SCADA editor mode. It
    ''' then rebuilds the strip's items in a fixed order: three hidden indicator labels, the log
    ''' icons and the smoothing level drop-down. It also resets LineConfigs to one default slot, so
    ''' line entries have to be added after it runs.
    ''' </summary>
    Public Sub BuildStatusBar()
        Dim SBName As Boolean = False

        ' Only the first control named "info" is used, and it must be a StatusStrip or the cast
        ' throws.
        For Each C As Control In ContentPanel.Controls
            If C.Name = "info" Then
                SBName = True
                If ResolveKind() = CalibrationTools.LoadStatus.SCADAEDITORMODE Then
                    CType(C, StatusStrip).GripStyle = ToolStripGripStyle.Hidden
                    CType(C, StatusStrip).SizingGrip = False
                End If
                Exit For
            End If
        Next

        If Not SBName Then
            Dim GS As ToolStripGripStyle = ToolStripGripStyle.Visible
            Dim SGS As Boolean = True
            If ResolveKind() = CalibrationTools.LoadStatus.SCADAEDITORMODE Then
                GS = ToolStripGripStyle.Hidden
                SGS = False
            End If
            Dim SS As New StatusStrip With {.Name = "info", .Dock = DockStyle.Bottom, .Enabled = True, .Visible = True, .ShowItemToolTips = True, .GripStyle = GS, .SizingGrip = SGS}
            ContentPanel.Controls.Add(SS)
            CType(ContentPanel.Controls("info"), StatusStrip).Refresh()
            ContentPanel.Refresh()
        End If
        'Array di variabili utilizzato nella gestione degli iconatori
        ReDim LineConfigs(0)
        ' Clearing the items first lets repeated calls rebuild the strip without duplicating items
        ' or their click handlers.
        CType(ContentPanel.Controls("info"), StatusStrip).Items.Clear()

        Dim outsidecontrolsimagelabel As New ToolStripLabel

        outsidecontrolsimagelabel.Name = "outsidecontrolsimage"
        outsidecontrolsimagelabel.Image = My.Resources.outside
        outsidecontrolsimagelabel.AutoSize = True
        ' Each indicator label has its own Name, so it can be looked up in Items by key, as
        ' smoothinglevel_sb_Click does for SMOOTHINGLEVEL.
        outsidecontrolsimagelabel.Visible = False
        outsidecontrolsimagelabel.ToolTipText = AppContext.AppContext.LoadPhrase("ToolTip", "SOMECONTROLSAREOUTSIDEBOUNDARIES", Nothing)

        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(outsidecontrolsimagelabel)

        Dim stackedcontrolsimagelabel As New ToolStripLabel

        stackedcontrolsimagelabel.Name = "stackedcontrolsimage"
        stackedcontrolsimagelabel.Image = My.Resources.layers
        stackedcontrolsimagelabel.AutoSize = True
        stackedcontrolsimagelabel.Visible = False
        stackedcontrolsimagelabel.ToolTipText = AppContext.AppContext.LoadPhrase("ToolTip", "SOMECONTROLSARESTACKED", Nothing)

        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(stackedcontrolsimagelabel)

        Dim DynamicChangelabel As New ToolStripLabel

        DynamicChangelabel.Name = "dynamicchangeimage"
        DynamicChangelabel.Image = My.Resources.dynamicchange16
        DynamicChangelabel.AutoSize = True
        DynamicChangelabel.Visible = False
        DynamicChangelabel.ToolTipText = AppContext.AppContext.LoadPhrase("ToolTip", "DYNAMICCHANGEISENABLED", Nothing)

        AddHandler DynamicChangelabel.Click, AddressOf OnDynamicChangeClick

        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(DynamicChangelabel)

        Dim iconaclock As Image = Nothing
        Dim FGICO As Image = Nothing
        Dim PGICO As Image = Nothing
        ' GetLogIcons fills these only when logging is enabled. Otherwise they stay Nothing but
        ' are still added, so the recorded positions do not depend on the log state.
        GetLogIcons(iconaclock, FGICO, PGICO)

        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(iconaclock)
        ' These CalibrationTools fields store item positions in the strip. With the
        ' three labels above, the clock is item 3, FGICO item 4 and PGICO item 5. Adding or
        ' removing a label before here shifts all three.
        CalibrationTools.ClockIconIndex = CType(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(FGICO)
        CalibrationTools.WriteIconIndex = CType(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(PGICO)
        CalibrationTools.VariableIconIndex = CType(ContentPanel.Controls("info"), StatusStrip).Items.Count - 1

        Dim ConnectionRateLbl As New ToolStripDropDownButton

        ConnectionRateLbl.Name = "SMOOTHINGLEVEL"
        ' The caption is the trimmed localized phrase, then ": ", then the form's current level,
        ' so level 4 shows "<phrase>: 4". smoothinglevel_sb_Click rebuilds the same text.
        ConnectionRateLbl.Text = Trim(AppContext.AppContext.LoadPhrase("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & MelriZaCommonModule.FormStates(FormIndex).SmoothingLevel.ToString

        ' Offers eleven choices, 0 to 10, each item's text being its level, which the click
        ' handler converts back to a number.
        For i = 0 To 10
            Dim subitem As ToolStripItem = ConnectionRateLbl.DropDownItems.Add(i.ToString)
            AddHandler subitem.Click, AddressOf smoothinglevel_sb_Click
        Next

        CType(ContentPanel.Controls("info"), StatusStrip).Items.Add(ConnectionRateLbl)

    End Sub

    ''' <summary>
    ''' Calls DisableOtherEditors with no control, and only when HasEnabledWriters returns True.
    ''' </summary>
    Private Sub OnDynamicChangeClick(sender As Object, e As EventArgs)
        If (HasEnabledWriters()) Then
            DisableOtherEditors(Nothing, Nothing, True)
        End If
    End Sub

    ''' <summary>
    ''' Converts the clicked item's text, "0" to "10", into the level. The caption is then refreshed
    ''' from the value stored in FormStates, not from the clicked text, so it shows whatever
    ''' SetSmoothingLevel kept.
    ''' </summary>
    Private Sub smoothinglevel_sb_Click(sender As Object, e As EventArgs)
        Dim sLevel As String = CType(sender, ToolStripItem).Text
        CalibrationTools.SetSmoothingLevel(FormIndex, CType(sLevel, Integer))
        CType(ContentPanel.Controls("info"), StatusStrip).Items.Item("SMOOTHINGLEVEL").Text = Trim(AppContext.AppContext.LoadPhrase("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & MelriZaCommonModule.FormStates(FormIndex).SmoothingLevel.ToString
    End Sub


    ''' <summary>
    ''' Picks the clock, frame and page images for the status strip; BuildStatusBar passes FGICO as
    ''' pgif and PGICO as ppag. Nothing is assigned when LogEnable is off, so callers keep what they
    ''' passed in. The choice depends on whether the form's item controller is flagged and on the
    ''' communication submode. In calibration mode with objects present, it also depends on the tipo
    ''' of the first control the cache yields.
    ''' </summary>
    Public Sub GetLogIcons(ByRef iconaclock As Drawing.Image, ByRef pgif As Drawing.Image, ByRef ppag As Drawing.Image)
        Dim issubscadaeditmod As Boolean = False
        Dim klistamodificata As Boolean = False
        If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then
            If (Not MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged) Then
                Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' In calibration mode with zero objects neither flag is set, so iconaclock
                        ' and pgif keep their passed values while ppag still becomes the page
                        ' icon.
                        If MelriZaCommonModule.FormStates(FormIndex).QuantitaOggettiFinestra > 0 Then

                            ' Exit For limits the test to the first control: tipo 104 or 105
                            ' clears the clock and frame icons, and any other tipo shows them.
                            For Each tempKey As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                                Select Case tempKey.tipo
                                    Case 104, 105
                                        klistamodificata = True
                                        issubscadaeditmod = False
                                    Case Else
                                        issubscadaeditmod = True
                                End Select
                                Exit For
                            Next

                        End If
                    Case Else
                        issubscadaeditmod = True
                End Select

                If issubscadaeditmod Then
                    If LogService.IsClockRunning Then
                        iconaclock = My.Resources.ClockWorking
                    Else
                        iconaclock = My.Resources.ClockStill
                    End If
                    ' The frame icon appears only when LogService has frames, in its active
                    ' variant while a frame is active; otherwise pgif is cleared.
                    If LogService.HasFrames Then
                        If LogService.IsFrameActive Then
                            pgif = My.Resources.fotogrammiATTIVO2
                        Else
                            pgif = My.Resources.fotogrammi2
                        End If
                    Else
                        pgif = Nothing
                    End If
                ElseIf klistamodificata Then
                    iconaclock = Nothing
                    pgif = Nothing
                End If
                ppag = My.Resources.page
            Else
                Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
                    Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        If MelriZaCommonModule.FormStates(FormIndex).QuantitaOggettiFinestra > 0 Then
                            For Each tempKey As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                                Select Case tempKey.tipo
                                    Case 104, 105
                                        issubscadaeditmod = False
                                    Case Else
                                        issubscadaeditmod = True
                                End Select
                                Exit For
                            Next
                        End If
                    Case Else
                        issubscadaeditmod = True
                End Select
                If issubscadaeditmod Then
                    If LogService.IsLogClockRunning Then
                        iconaclock = My.Resources.ClockWorking
                    Else
                        iconaclock = My.Resources.ClockStill
                    End If
                Else
                    iconaclock = Nothing
                End If
                pgif = Nothing
                ppag = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Frames the given control with the red _loadingPicture, grown by _displayMode pixels on every
    ''' side and sent to the back so it shows around the control. It is hidden when the control is
    ''' not found, is not updatable or is not visible.
    ''' </summary>
    Public Sub UpdateErrorHighlight(ByVal tempKey As CtrlWinClass)
        ' While the highlight is hidden, this saved geometry keeps its default values, so any
        ' differing target makes the box move and show. Right and Bottom hold width and height,
        ' not edges.
        Dim SavedRectError As ControlBounds
        If _loadingPicture.Visible Then
            SavedRectError.Left = _loadingPicture.Left
            SavedRectError.Top = _loadingPicture.Top
            SavedRectError.Right = _loadingPicture.Width
            SavedRectError.Bottom = _loadingPicture.Height
        End If


        Dim ctrlRectangle As ControlBounds
        Dim found As Boolean
        Dim ctrl As New Control

        TryGetControl(tempKey.MyKeyInCollection, found, ctrl)

        If found Then

            If tempKey.CtrlAggiornabile And ctrl.Visible Then
                ' A control at Left 10, Top 20, sized 100 by 30, with _displayMode 2, gets a
                ' highlight at Left 8, Top 18, sized 104 by 34.
                ctrlRectangle.Top = ctrl.Top - _displayMode
                ctrlRectangle.Left = ctrl.Left - _displayMode
                ctrlRectangle.Bottom = ctrl.Height + _displayMode * 2
                ctrlRectangle.Right = ctrl.Width + _displayMode * 2

                ' The box is only moved when its geometry changes, so repeated calls for the same
                ' control leave it as it is.
                If ctrlRectangle.Left <> SavedRectError.Left Or ctrlRectangle.Top <> SavedRectError.Top Or ctrlRectangle.Right <> SavedRectError.Right Or ctrlRectangle.Bottom <> SavedRectError.Bottom Then
                    _loadingPicture.Visible = False
                    _loadingPicture.Top = ctrlRectangle.Top
                    _loadingPicture.Left = ctrlRectangle.Left
                    _loadingPicture.Height = ctrlRectangle.Bottom
                    _loadingPicture.Width = ctrlRectangle.Right
                    _loadingPicture.SendToBack()
                    _loadingPicture.Visible = True
                End If
            Else
                _loadingPicture.Visible = False
            End If
        Else
            _loadingPicture.Visible = False
        End If


    End Sub


    ''' <summary>
    ''' Initializes the form's editing state. It clears the selection, cached geometry and undo/redo
    ''' history, then creates the move button, the selection and area overlays, four hidden red
    ''' markers, the strip chart controller and the error highlight. It then builds every cached
    ''' control.
    ''' </summary>
    Public Sub SetArrayMovimento()
        _lastKeyTick = 0L
        PendingItems = New List(Of SelectionEntry)
        _cachedLeft = 0
        _cachedTop = 0
        _cachedWidth = 0
        _cachedHeight = 0
        UndoCollection = New Collection
        RedoCollection = New Collection
        ControlsByKey = New Collection

        _closeButton = New Button With {.Name = "moveme", .Visible = False, .TabStop = False, .Image = My.Resources.move6, .Width = 22, .Height = 22}
        AddHandler _closeButton.MouseDown, AddressOf OnMouseLeftClick
        ContentPanel.Controls.Add(_closeButton)

        ' Both overlays use alpha 120 out of 255, so controls stay visible beneath the blue
        ' selection and green area boxes.
        FrontPictureBox = New MyPictureBox With {.Name = "areasel", .BorderStyle = BorderStyle.None, .BackColor = Color.FromArgb(120, Color.Blue)}
        SetFrontPictureVisible(False)
        FrontPictureBox.TabStop = False
        AddHandler FrontPictureBox.MouseDown, AddressOf PictureMouseDown
        AddHandler FrontPictureBox.MouseMove, AddressOf PictureMouseMove
        ContentPanel.Controls.Add(FrontPictureBox)

        BackPictureBox = New MyPictureBox With {.Name = "areaconf", .BorderStyle = BorderStyle.FixedSingle, .BackColor = Color.FromArgb(120, Color.Green)}
        SetBackPictureVisible(False)
        BackPictureBox.TabStop = False
        AddHandler BackPictureBox.MouseDown, AddressOf OnAreaMouseDown
        ContentPanel.Controls.Add(BackPictureBox)

        _rangeMin = New MelriZaCommonModule.FramedRectangle With {.BorderPen = Pens.Red, .FillBrush = Brushes.Red, .IsVisible = False}
        _leftRect = New MelriZaCommonModule.FramedRectangle With {.BorderPen = Pens.Red, .FillBrush = Brushes.Red, .IsVisible = False}
        _bottomRect = New MelriZaCommonModule.FramedRectangle With {.BorderPen = Pens.Red, .FillBrush = Brushes.Red, .IsVisible = False}
        _rangeDefault = New MelriZaCommonModule.FramedRectangle With {.BorderPen = Pens.Red, .FillBrush = Brushes.Red, .IsVisible = False}

        ContentPanel.RollToolBar_R.Visible = False
        ContentPanel.RollToolBar_R.Height = 25
        ContentPanel.ROLLTOOLBAR_R_GALLERYTAB.Visible = False

        ChartPane = New StripChart.StripChartModule.StripChartController(Me)

        _loadingPicture = New PictureBox With {.Name = "EvidenziatoreErrore", .TabStop = False, .Visible = False, .BackColor = Color.Red}
        ContentPanel.Controls.Add(_loadingPicture)

        For Each tempKey As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            ' BuildControl runs once per cached control, after every overlay has been added to
            ' ContentPanel.
            BuildControl(tempKey)
        Next

        ContentPanel.ToolTip1.Active = True
        ContentPanel.ToolTip1.ShowAlways = True
        ' Tooltips appear after 100 ms, stay for 5 seconds and reshow after 500 ms.
        ContentPanel.ToolTip1.AutoPopDelay = 5000
        ContentPanel.ToolTip1.InitialDelay = 100
        ContentPanel.ToolTip1.ReshowDelay = 500
        ReDim LineConfigs(0)
        FormController.HideForm(False)
        MelriZaCommonModule.FormStates(FormIndex).StatoLogEnable_StripChart = False
    End Sub

    Public Sub OnSliderParentEvent(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The sender must be a child of a Controllo_SliderDouble; any other parent makes the cast
        ' throw.
        Dim t As Controllo_SliderDouble = CType(CType(sender, System.Windows.Forms.Control).Parent, Controllo_SliderDouble)
        ApplySliderValue(t, e)

    End Sub

    ''' <summary>
    ''' Handles a slider change. It finds the slider's control by ControlKey, makes that control the
    ''' one being edited and, when instant apply holds, pushes the current text of its editor's text
    ''' box into history. The value pushed is the editor text, not the slider's own value. The
    ''' sender has to be a Controllo_SliderDouble; a missing control or editor only prints a debug
    ''' marker.
    ''' </summary>
    Public Sub ApplySliderValue(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim CurrentSlider As Controllo_SliderDouble = CType(sender, Controllo_SliderDouble)
        Dim i As Boolean = False
        Dim kCurrentTag_ As CtrlWinClass
        kCurrentTag_ = CalibrationTools.FindControlByKey(CurrentSlider.ControlKey, i)

        If i Then

            ' The EditorsByKey lookup below follows PlaceEditorControls, so it sees whatever
            ' editor state that call leaves.
            Call DisableOtherEditors(Nothing, kCurrentTag_, False)
            PlaceEditorControls(kCurrentTag_)

            ' By default the change is applied at once only when InstantApplyMode is 1. A control with
            ' CustomSliderManagement uses its own setting instead.
            Dim ManageSliderChangeCondition As Boolean = (MelriZaCommonModule.InstantApplyMode = 1)

            ' With InstantApplyMode 1, a control with CustomSliderManagement set and
            ' SliderChangeInstantlyApplied False is still not pushed.
            If kCurrentTag_.CustomSliderManagement Then
                ManageSliderChangeCondition = kCurrentTag_.SliderChangeInstantlyApplied
            End If
            If ManageSliderChangeCondition Then
                If EditorsByKey.ContainsKey(kCurrentTag_.MyKeyInCollection) Then
                    Dim CtrlCollection_CurrentControlBeingWriteByEditFreedomTextbox As TextBox = EditorsByKey(kCurrentTag_.MyKeyInCollection).EditFreedomTextBox
                    Dim CurrentTextBoxValue As String = CtrlCollection_CurrentControlBeingWriteByEditFreedomTextbox.Text
                    PushHistory(kCurrentTag_, CurrentTextBoxValue)
                Else
                    CommonModuleAC.SuperDebugPrint("!")
                End If
            End If
        Else
            CommonModuleAC.SuperDebugPrint("!")
        End If

    End Sub

End Class
End Namespace
