' Editing commands for the controls of one display window, all working on the shared ControlCache,
' which is keyed by window index and then by control ID. Pasting copies the selected controls from
' any window into this one after a serial-line check, giving each a new ID and key, a grid offset
' and type-specific setup. Alignment and size matching change the selected controls in place. Each
' edit pushes an undo state before the change and a redo state after layout; the window then
' refreshes communication, knob links, status and selection and is marked Modified.
Imports TalvaLor
Imports CalneZa
Imports App.DeviceStatus
Imports App.KnobControl
Imports PotentiometerCalibration
Imports ApplicationRuntime
Imports MelriZaCommon
Imports FormHandling

Namespace DisplayEditor
Partial Friend Class DisplayController


    ''' <summary>
    ''' Returns True if at least one control was pasted. CollectionCtrlToSel is rebuilt to hold
    ''' exactly the new keys in paste order, so the caller can select them; if nothing is pasted,
    ''' the array the caller passed in is left as it was.
    ''' </summary>
    Public Function PasteSelectedControls(ByVal incrX As Integer, ByVal incrY As Integer, ByRef CollectionCtrlToSel() As String) As Boolean
        Dim OKCriterio1 As Boolean

        Dim indice As Integer = -1
        PasteSelectedControls = False
        Dim colIncollare As New List(Of CtrlWinClass)
        For Each dict As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each ctrlxx As CtrlWinClass In dict.Values
                colIncollare.Add(DirectCast(ctrlxx.Clone, CtrlWinClass))
            Next
        Next
        For Each CtrlCopiato As CtrlWinClass In colIncollare

            ' Selection is read from the clones and spans all windows, so controls selected in
            ' another window are pasted here too.
            If CtrlCopiato.Selected Then
                OKCriterio1 = Me.AreLineSettingsCompatible(CtrlCopiato)
                If OKCriterio1 Then
                    Dim ctrlincollato As CtrlWinClass = DirectCast(CtrlCopiato.Clone, CtrlWinClass)
                    ctrlincollato.windowindex = Me.FormIndex
                    ctrlincollato.Selected = False
                    ' The offset is given in grid steps from the stored selection vertex. For
                    ' example, if dx_vertice_selezione is 40, incrX is 2 and GridStep is 8, then
                    ' posx becomes 56.
                    ctrlincollato.posx = ctrlincollato.dx_vertice_selezione + incrX * AppContext.AppContext.GridStep
                    ctrlincollato.posy = ctrlincollato.dy_vertice_selezione + incrY * AppContext.AppContext.GridStep
                    ctrlincollato.ID = CalibrationTools.NextControlId(FormIndex)
                    ctrlincollato.OrdineScritturaPerLogStoreEChart = ctrlincollato.ID
                    ctrlincollato.MyKeyInCollection = CalibrationTools.BuildTimestampedId(FormIndex, ctrlincollato.ID)
                    indice += 1
                    ' indice starts at -1, so the first paste resizes the array to one element and
                    ' each later paste grows it by one.
                    ReDim Preserve CollectionCtrlToSel(indice)
                    CollectionCtrlToSel(indice) = ctrlincollato.MyKeyInCollection
                    ' The undo entry is captured while CtrlAggiornabile is False. The flag is
                    ' restored before the control enters the cache, so only BuildControl could
                    ' turn it off before the check below.
                    ctrlincollato.CtrlAggiornabile = False
                    Me.PushUndoState(ctrlincollato)
                    ctrlincollato.CtrlAggiornabile = True
                    MelriZaCommonModule.ControlCache(Me.FormIndex).Add(ctrlincollato.ID, ctrlincollato)
                    Me.BuildControl(ctrlincollato)
                    Dim CreatoDeviceDriver As Boolean = False
                    If (ctrlincollato.CtrlAggiornabile) Then
                        Select Case ctrlincollato.tipo
                            Case 6
                                CalibrationTableTools.UpdatePotentiometerTable(False, ctrlincollato, 1100, False, CreatoDeviceDriver)
                                KnobController.RecalculateKnobRange(ctrlincollato.windowindex, ctrlincollato)
                                If KnobController.IsCommunicating Then
                                    ' Only for PotSliderID 7 during live communication is the
                                    ' value copied. It is read through the source window's item
                                    ' controller using the snapshot control, not the pasted one.
                                    If ctrlincollato.PotSliderID = 7 Then
                                        SetPotValue(ctrlincollato, MelriZaCommonModule.ItemControllers(CtrlCopiato.windowindex).GetClampedPointerValue(CtrlCopiato))
                                    End If
                                End If
                            Case 5
                                PollingModule.ComputeGaugeScale(ctrlincollato.windowindex, ctrlincollato)
                            Case 2
                                If ctrlincollato.CommandEnabled Then
                                    ctrlincollato.CommandSizeIsDefined = False
                                End If
                        End Select
                    End If
                    ' Only the type 6 branch receives CreatoDeviceDriver. Layout is skipped only
                    ' when that variable is True after the branch; every other type is always laid
                    ' out here.
                    If Not CreatoDeviceDriver Then
                        LayoutDisplayControl(False, ctrlincollato, -1, False, True, True)
                    End If
                    PushRedoState(ctrlincollato)
                    PasteSelectedControls = True
                End If
            End If
        Next
        ' The window-wide refreshes run once after all pastes, and only if something was pasted.
        If PasteSelectedControls Then
            Me.MarkAllControlsUpdated(FormIndex)
            CalibrationTools.UpdateCommunicationEnabled(FormIndex)
            CalibrationTools.RefreshWindowControls(FormIndex)
            Me.RefreshLayout(False, False)
            If FormController.ActiveControl IsNot Nothing Then
                ResetDevices(FormController.ActiveControl.DbMisBasePuro_get(), False)
            End If
            KnobController.HandleKnobLinkState()
            CalibrationTools.RefreshUpdatableState()
            Modified = True
            ' A nonzero ResolveKind only refreshes layout and selection. Zero instead runs the
            ' outside and stacked control updates, whose Boolean results are not used.
            If ResolveKind() <> 0 Then
                RefreshLayout(False, False)
                RefreshSelection(3, False)
            Else
                If UpdateOutsideControls(True, False) Then
                End If
                If UpdateStackedControls(True) Then
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns False only when the candidate's serial line or bit rate differs from those of an
    ''' updatable control already in this window. A candidate with no database name, of type 1, on
    ''' ETHERNET, or with an empty line or zero bit rate always passes.
    ''' </summary>
    Private Function AreLineSettingsCompatible(ByVal CtrlCursor As CtrlWinClass) As Boolean
        AreLineSettingsCompatible = True
        Dim DevProtocollo As String = ""
        Dim DevBitRate As Integer = 0
        ' All device variables are looked up on Devices(0), whatever device the control belongs
        ' to.
        If CtrlCursor.DbMisBasePuro_get() <> "" Then
            DevProtocollo = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCursor.DbMisBasePuro_get()).LineString_Application
            DevBitRate = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCursor.DbMisBasePuro_get()).BitRate_Application
        Else
            SuperDebugPrint("no db")
        End If
        If CtrlCursor.DbMisBasePuro_get() <> "" And Not (CtrlCursor.tipo = 1) And DevProtocollo <> "" And DevProtocollo <> "ETHERNET" And DevBitRate <> 0 Then

            For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values

                ' Existing controls that are not updatable, are of type 1, or have no line or bit
                ' rate are not compared.
                If CtrlCopiato.CtrlAggiornabile Then
                    If CtrlCopiato.DbMisBasePuro_get() <> "" Then
                        If Not (CtrlCopiato.tipo = 1) And CtrlCopiato.DbMisBasePuro_get() <> "" Then
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCopiato.DbMisBasePuro_get()).LineString_Application <> "" And AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCopiato.DbMisBasePuro_get()).BitRate_Application <> 0 Then
                                ' A single mismatch is enough to reject the candidate. For
                                ' example, a candidate on line A at 9600 against an existing
                                ' control on line A at 19200 gives False, even though the line
                                ' strings match.
                                If DevProtocollo <> AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCopiato.DbMisBasePuro_get()).LineString_Application Or Not (DevBitRate = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(CtrlCopiato.DbMisBasePuro_get()).BitRate_Application) Then
                                    AreLineSettingsCompatible = False
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Checks every selected control in every window against this window's line settings. Exit For
    ''' leaves only the current window's loop, but once the result is False it can never return to
    ''' True.
    ''' </summary>
    Private Function AllSelectedCompatible() As Boolean
        AllSelectedCompatible = True

        For Each dict As Dictionary(Of Integer, CtrlWinClass) In MelriZaCommonModule.ControlCache.Values
            For Each CtrlCopiato As CtrlWinClass In dict.Values

                If CtrlCopiato.Selected Then
                    If Not AreLineSettingsCompatible(CtrlCopiato) Then
                        AllSelectedCompatible = False
                        Exit For
                    End If
                End If
            Next
        Next
    End Function

    ''' <summary>
    ''' Moves every selected, updatable control to the cursor's posx, while posy is snapped by
    ''' SnapToNearestEightValue. Nothing happens when HasSelection is False.
    ''' </summary>
    Public Sub AlignSelectedLeft(ByVal CtrlCursor As CtrlWinClass)
        If Not Me.HasSelection Then
            Exit Sub
        End If
        Dim visibile As Boolean

        For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
            If CtrlCopiato.CtrlAggiornabile Then
                If CtrlCopiato.Selected Then
                    Me.PushUndoState(CtrlCopiato)
                    ' The undo state is pushed before either coordinate changes, so undo restores
                    ' the position the control had before alignment.
                    CtrlCopiato.posx = CtrlCursor.posx
                    CtrlCopiato.posy = CalibrationTools.SnapToNearestEightValue(CtrlCopiato.posy)
                    'cambiato posx,posy--->controllo mover.
                    Dim SwcCopy As New System.Windows.Forms.Control
                    ' Layout and the redo push happen only when visibile, as left by
                    ' TryGetControl, is True. Controls that are not visible keep their new
                    ' coordinates but are not laid out.
                    Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopy)
                    If visibile Then
                        SwcCopy.Visible = True
                        LayoutDisplayControl(False, CtrlCopiato, -1, False, True, True)
                        PushRedoState(CtrlCopiato)
                    End If
                End If
            End If
        Next
        CalibrationTools.UpdateCommunicationEnabled(FormIndex)
        KnobController.HandleKnobLinkState()
        UpdateStatusItems()
        Modified = True
        Me.PendingItems.Clear()
        RefreshSelection(3, False)
        If UpdateOutsideControls(True, False) Then
        End If
        If UpdateStackedControls(True) Then
        End If
    End Sub

    ''' <summary>
    ''' Mirrors AlignSelectedLeft on the other axis: posy is copied from the cursor and posx is
    ''' snapped with SnapToNearestEightMultiple.
    ''' </summary>
    Public Sub AlignSelectedTop(ByVal CtrlCursor As CtrlWinClass)
        If Not Me.HasSelection Then
            Exit Sub
        End If
        Dim visibile As Boolean
        For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
            If CtrlCopiato.CtrlAggiornabile Then
                If CtrlCopiato.Selected Then
                    Me.PushUndoState(CtrlCopiato)
                    CtrlCopiato.posx = CalibrationTools.SnapToNearestEightMultiple(CtrlCopiato.posx)
                    CtrlCopiato.posy = CtrlCursor.posy
                    'cambiato posx,posy--->controllo mover.
                    Dim SwcCopy As New System.Windows.Forms.Control
                    Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopy)
                    If visibile Then
                        SwcCopy.Visible = True
                        LayoutDisplayControl(False, CtrlCopiato, -1, False, True, True)
                        PushRedoState(CtrlCopiato)
                    End If
                End If
            End If
        Next
        CalibrationTools.UpdateCommunicationEnabled(FormIndex)
        KnobController.HandleKnobLinkState()
        UpdateStatusItems()
        Modified = True
        Me.PendingItems.Clear()
        RefreshSelection(3, False)
        If UpdateOutsideControls(True, False) Then
        End If
        If UpdateStackedControls(True) Then
        End If
    End Sub

    ''' <summary>
    ''' Resizing is driven by the cursor control's type and runs only if the cursor itself is
    ''' visible. The refresh steps after the Select run in every case, even when nothing was
    ''' resized.
    ''' </summary>
    Public Sub MatchSelectedSize(ByVal CtrlCursor As CtrlWinClass)
        Dim maxlargh1_valenza As Integer = 0
        Dim maxlargh2_valenza As Integer = 0
        Dim maxlargh3_valenza As Integer = 0
        Dim maxLedOrGaugeOrCustomControlSize As Integer = 0
        Dim swidth As Integer
        Dim visibile As Boolean
        Dim CtrlCursorFonte As Font
        CtrlCursorFonte = DirectCast(System.Windows.Forms.Control.DefaultFont.Clone(), Font)
        ' The font assigned here is the cursor's own Font instance, and that same instance is
        ' handed to each type 2 and 11 control below.
        CtrlCursorFonte = CtrlCursor.Fonte
        Dim SwcCopy As New System.Windows.Forms.Control
        Me.TryGetControl(CtrlCursor.MyKeyInCollection, visibile, SwcCopy)
        Dim CreatoDeviceDriver As Boolean
        If visibile Then
            swidth = SwcCopy.Width * AppContext.AppContext.GridStep
            Select Case CtrlCursor.tipo
                ' For gauges (type 5) and type 4 controls, the cursor's size is copied to every
                ' selected control of the same type, not a maximum. The undo state is pushed even
                ' when the size already matches.
                Case 5
                    maxLedOrGaugeOrCustomControlSize = CtrlCursor.LedOrGaugeOrCustomControlSize
                    For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
                        If CtrlCopiato.Selected Then
                            Select Case CtrlCopiato.tipo
                                Case 5
                                    Me.PushUndoState(CtrlCopiato)
                                    If CtrlCopiato.LedOrGaugeOrCustomControlSize <> maxLedOrGaugeOrCustomControlSize Then
                                        CtrlCopiato.LedOrGaugeOrCustomControlSize = maxLedOrGaugeOrCustomControlSize
                                    End If
                                    Dim SwcCopyOrLabelCopy As New System.Windows.Forms.Control
                                    Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopyOrLabelCopy)
                                    If visibile Then
                                        SwcCopyOrLabelCopy.Visible = True
                                        CreatoDeviceDriver = False
                                        LayoutDisplayControl(False, CtrlCopiato, -1, CreatoDeviceDriver, True, True)
                                        PushRedoState(CtrlCopiato)
                                    End If
                            End Select
                        End If
                    Next
                Case 4
                    maxLedOrGaugeOrCustomControlSize = CtrlCursor.LedOrGaugeOrCustomControlSize
                    For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
                        If CtrlCopiato.Selected Then
                            Select Case CtrlCopiato.tipo
                                Case 4
                                    Me.PushUndoState(CtrlCopiato)
                                    If CtrlCopiato.LedOrGaugeOrCustomControlSize <> maxLedOrGaugeOrCustomControlSize Then
                                        CtrlCopiato.LedOrGaugeOrCustomControlSize = maxLedOrGaugeOrCustomControlSize
                                    End If
                                    Dim SwcCopyOrLabelCopy As New System.Windows.Forms.Control
                                    Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopyOrLabelCopy)
                                    If visibile Then
                                        SwcCopyOrLabelCopy.Visible = True
                                        CreatoDeviceDriver = False
                                        LayoutDisplayControl(False, CtrlCopiato, -1, CreatoDeviceDriver, True, True)
                                        PushRedoState(CtrlCopiato)
                                    End If
                            End Select
                        End If
                    Next
                ' Text widths start at the cursor's values and grow to the largest found among
                ' selected controls of types 2, 11 and 13.
                Case Else
                    maxlargh1_valenza = CtrlCursor.LarghezzaTesto1
                    maxlargh2_valenza = CtrlCursor.LarghezzaTesto2
                    maxlargh3_valenza = CtrlCursor.LarghezzaTestoV
                    For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
                        If CtrlCopiato.Selected Then
                            Select Case CtrlCopiato.tipo
                                Case 2, 11, 13
                                    If CtrlCopiato.LarghezzaTesto1 > maxlargh1_valenza Then
                                        maxlargh1_valenza = CtrlCopiato.LarghezzaTesto1
                                    End If
                                    If CtrlCopiato.LarghezzaTesto2 > maxlargh2_valenza Then
                                        maxlargh2_valenza = CtrlCopiato.LarghezzaTesto2
                                    End If
                                    If CtrlCopiato.LarghezzaTestoV > maxlargh3_valenza Then
                                        maxlargh3_valenza = CtrlCopiato.LarghezzaTestoV
                                    End If
                            End Select
                        End If
                    Next
                    ' Only types 2 and 11 are widened, so type 13 raises the maximum but is never
                    ' changed. Widths only grow: for example, cursor 50/30/20 with a selected
                    ' control at 80/10/20 and another at 40/60/0 leaves both at 80/60/20.
                    For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
                        If CtrlCopiato.Selected Then
                            Select Case CtrlCopiato.tipo
                                Case 2, 11
                                    Me.PushUndoState(CtrlCopiato)
                                    CtrlCopiato.Fonte = CtrlCursorFonte
                                    If CtrlCopiato.LarghezzaTesto1 < maxlargh1_valenza Then
                                        CtrlCopiato.LarghezzaTesto1 = maxlargh1_valenza
                                    End If
                                    If CtrlCopiato.LarghezzaTesto2 < maxlargh2_valenza Then
                                        CtrlCopiato.LarghezzaTesto2 = maxlargh2_valenza
                                    End If
                                    If CtrlCopiato.LarghezzaTestoV < maxlargh3_valenza Then
                                        CtrlCopiato.LarghezzaTestoV = maxlargh3_valenza
                                    End If
                                    Dim SwcCopyOrLabelCopy As New System.Windows.Forms.Control
                                    Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopyOrLabelCopy)
                                    If visibile Then
                                        SwcCopyOrLabelCopy.Visible = True
                                        CreatoDeviceDriver = False
                                        LayoutDisplayControl(False, CtrlCopiato, -1, CreatoDeviceDriver, True, True)
                                        PushRedoState(CtrlCopiato)
                                    End If
                            End Select
                        End If
                    Next
            End Select
        End If
        ' The form state of this window is updated before the communication and knob refreshes
        ' that every edit command runs.
        MelriZaCommonModule.FormStates(Me.FormIndex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()
        CalibrationTools.UpdateCommunicationEnabled(FormIndex)
        KnobController.HandleKnobLinkState()
        UpdateStatusItems()
        Modified = True
        Me.PendingItems.Clear()
        RefreshSelection(3, False)
        If UpdateOutsideControls(True, False) Then
        End If
        If UpdateStackedControls(True) Then
        End If

    End Sub

    ''' <summary>
    ''' Returns the bounding box of the visible selected controls in window-control pixels, taken
    ''' from Left, Top, Width and Height, not from posx and posy.
    ''' </summary>
    Public Sub MinLimitsSel(ByRef xSel As Integer, ByRef ySel As Integer, ByRef dxSel As Integer, ByRef dySel As Integer)
        Dim visibile As Boolean
        ' The sentinels are replaced on the first visible control. With no visible selected
        ' control the bounds are all returned as zero.
        Dim XMin As Integer = Integer.MaxValue
        Dim YMin As Integer = Integer.MaxValue
        Dim XMax As Integer = Integer.MinValue
        Dim YMax As Integer = Integer.MinValue
        Dim swcx, swcy As Integer
        For Each CtrlCopiato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
            If CtrlCopiato.Selected Then
                Dim SwcCopy As New System.Windows.Forms.Control
                Me.TryGetControl(CtrlCopiato.MyKeyInCollection, visibile, SwcCopy)
                If visibile Then
                    ' Left and top feed the minimum, while right and bottom edges feed the
                    ' maximum.
                    swcx = SwcCopy.Left
                    swcy = SwcCopy.Top
                    XMin = MinOfInt(XMin, swcx)
                    YMin = MinOfInt(YMin, swcy)
                    swcx = SwcCopy.Left + SwcCopy.Width
                    swcy = SwcCopy.Top + SwcCopy.Height
                    XMax = MaxOfInt(XMax, swcx)
                    YMax = MaxOfInt(YMax, swcy)
                End If
            End If
        Next
        ' XMin can exceed XMax only if no visible selected control was found, because the first
        ' control found always sets XMin to at most XMax.
        If XMin > XMax Then
            XMin = 0
            YMin = 0
            XMax = 0
            YMax = 0
        End If
        xSel = XMin
        ySel = YMin
        ' For example, controls at (10,20) sized 30x40 and at (50,5) sized 10x10 give a minimum of
        ' (10,5) and a maximum of (60,60). That returns a width of 50 and a height of 55.
        dxSel = XMax - XMin
        dySel = YMax - YMin
    End Sub

    ''' <summary>
    ''' A linear scan of this window's controls by key. Unlike DeselectAll, there is no ContainsKey
    ''' guard, so ControlCache must already hold an entry for FormIndex.
    ''' </summary>
    Public Function HasControlWithKey(ByVal MyKeyInCollection As String) As Boolean
        For Each ctrlxx As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
            If ctrlxx.MyKeyInCollection = MyKeyInCollection Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Clears Selected only in this window. Selections in other windows remain, and
    ''' PasteSelectedControls would still pick them up.
    ''' </summary>
    Public Sub DeselectAll()
        If MelriZaCommonModule.ControlCache.ContainsKey(Me.FormIndex) Then
            For Each ctrl_selezionato As CtrlWinClass In MelriZaCommonModule.ControlCache(Me.FormIndex).Values
                ctrl_selezionato.Selected = False
            Next
        End If
    End Sub

End Class
End Namespace
