' Handles input, layout and selection for a display editor panel. Slider and text box events are
' passed on to HandleKeyPress or ApplySliderValue. A size change of ContentPanel triggers a
' relayout that depends on the form's communication mode, and selection changes rebuild the
' selection frame and the properties panel. Per-form state is read from MelriZaCommonModule by
' FormIndex (FormStates, ControlCache, ItemControllers), while PendingItems holds the last
' selection snapshot so RefreshSelection can tell whether anything changed. A typical selection
' runs SelectControl, then UpdateFocusedObject, then RefreshSelection(3), which places the four
' border bars and calls UpdateHighlightBounds.
Imports TalvaLor
Imports CalneZa
Imports MelriZa.DisplayFormStateClass
Imports App.DeviceStatus
Imports MelriZaCommon

Namespace DisplayEditor
Partial Friend Class DisplayController


    ''' <summary>
    ''' larghezza del controllo del form quando è stata eseguita l'ultima modifica
    ''' </summary>
    ''' <remarks></remarks>
    ''' <summary>
    ''' altezza massima del controllo del form quando è stata eseguita l'ultima modifica
    ''' </summary>
    ''' <remarks></remarks>


    ''' <summary>
    ''' indice del form a cui appartiene lo screencontent
    ''' </summary>
    ''' <remarks></remarks>
    ''' <summary>
    ''' riferimento al controllo Screencontent su cui è disegnato il filepage
    ''' </summary>
    ''' <remarks></remarks>
    ''' <summary>
    ''' riferimento al form che contiene il sc
    ''' </summary>
    ''' <remarks></remarks>







    Public Sub OnSliderFocusChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Reading Name throws when ActiveControl is Nothing; the Catch turns that into an empty
        ' name so the prefix test below fails and the method carries on.
        Dim cod As String
        Try
            cod = ContentPanel.ActiveControl.Name
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            cod = ""
        End Try
        ' When focus moves to a control whose name starts with "Slif" or "EditFreedom", the other
        ' editors are left as they are.
        If cod.StartsWith("Slif") Or cod.StartsWith("EditFreedom") Then
            Exit Sub
        End If

        Dim myslider As MelriZa.Controllo_SliderDouble = CType(sender, MelriZa.Controllo_SliderDouble)
        Dim found As Boolean = False
        ' Only the found flag drives the next step: the other editors are disabled only when the
        ' slider's ControlKey resolves through CalibrationTools.
        Dim cc As CtrlWinClass = CalibrationTools.FindControlByKey(myslider.ControlKey, found)
        If found Then
            DisableOtherEditors(Nothing, Nothing, False)
        End If
    End Sub

    ''' <summary>
    ''' A middle click behaves like pressing Enter (character code 13) on the text box, and the key
    ''' is taken from the text box's Tag.
    ''' </summary>
    Public Sub OnTextBoxMiddleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim myKeyInCollection As String
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            myKeyInCollection = Convert.ToString(CType(sender, Windows.Forms.TextBox).Tag)
            Dim handled As Boolean = False
            ' handled is a fresh local, so whatever HandleKeyPress sets in it is not read here.
            HandleKeyPress(myKeyInCollection, 13, handled)
        End If
    End Sub

    Public Sub OnSliderMiddleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim myKeyInCollection As String
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ' Same Enter emulation as for text boxes, but the key comes from the slider's
            ' ControlKey.
            myKeyInCollection = CType(sender, MelriZa.Controllo_SliderDouble).ControlKey
            Dim handled As Boolean = False
            HandleKeyPress(myKeyInCollection, 13, handled)
        End If
    End Sub

    ''' <summary>
    ''' Wheel up steps the slider up and wheel down steps it down, while a zero Delta does nothing.
    ''' Holding Shift passes True to the step call. Nothing happens at all when HasEnabledWriters is
    ''' False.
    ''' </summary>
    Public Sub OnSliderMouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim increment As Integer = 16
        Dim moltiplica_per_pagina_indexed As Boolean = My.Computer.Keyboard.ShiftKeyDown
        Dim myslider As MelriZa.Controllo_SliderDouble = CType(sender, MelriZa.Controllo_SliderDouble)
        If HasEnabledWriters() = False Then Exit Sub


        If e.Delta > 0 Then
            myslider.incrementa(moltiplica_per_pagina_indexed)
            ' The value is read back after the step and converted with CInt, which rounds to the
            ' nearest integer (halves go to the even neighbour) before it is applied.
            ApplySliderValue(myslider, CInt(myslider.GetSlidingFreedomValueBin()))
        ElseIf e.Delta < 0 Then
            myslider.decrementa(moltiplica_per_pagina_indexed)
            ApplySliderValue(myslider, CInt(myslider.GetSlidingFreedomValueBin()))
        End If

    End Sub

#Region "slider temporale"

    ''' <summary>
    ''' The highlight box is built around the top bar _rangeMin. It starts 2 px to its left and is 4
    ''' px wider, so for PosX 50 and Width 100 it gets Left 48 and Width 104. Its height is
    ''' _leftRect.Height plus 4. The method exits without effect when _rangeMin has not been
    ''' created.
    ''' </summary>
    Public Sub UpdateHighlightBounds()
        If _rangeMin Is Nothing Then Exit Sub
        BackPictureBox.Left = _rangeMin.PosX - 2
        BackPictureBox.Top = _rangeMin.PosY

        BackPictureBox.Width = _rangeMin.Width + 4
        BackPictureBox.Height = _leftRect.Height + 4


        SetBackPictureVisible(True)
    End Sub

#End Region

    ''' <summary>
    ''' indica se lo screencontent ha cambiato dimensione rispetto all'ultima volta che il metodo è stato chiamato
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks> setta le variabile privata _cachedWidth e _cachedHeight ogni volta che viene chiamata</remarks>
    Public Function RefreshLayoutForMode(ByVal b As Boolean) As Boolean


        ' Returns False when the panel size matches the cached one, so repeated calls with no
        ' resize do no work. For example, a panel still at 800x600 gives False.
        If (_cachedWidth = ContentPanel.Width) And (_cachedHeight = ContentPanel.Height) Then
            Return False
        Else
            ' The cache is updated before the relayout, so any call made during it at the same
            ' size returns False at once.
            _cachedWidth = ContentPanel.Width
            _cachedHeight = ContentPanel.Height
            Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                    UpdateBackground()
                    ' In display mode, the full relayout and selection reset run only when b is
                    ' True and ResolveKind gives UMBOUNDED. Clearing PendingItems and
                    ' ActiveControl makes RefreshSelection see a change and rebuild everything.
                    If ResolveKind() = CalibrationTools.LoadStatus.UMBOUNDED And b = True Then
                        RefreshLayout(False, False)
                        PropertiesPanel.FormController.ActiveControl = Nothing
                        PendingItems.Clear()
                        RefreshSelection(3, False)
                    End If

                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                    UpdateBackground()
                    Dim bounds As ControlBounds
                    bounds.Left = 0
                    bounds.Top = 0
                    bounds.Right = ContentPanel.Width - 0
                    ' The usable height is the panel height minus the status bar. With a panel 600
                    ' high and a 22 px bar, h_ecsl is 578, which is the height given to every type
                    ' 104 or 105 control.
                    bounds.Bottom = ContentPanel.Height - ChartPane.GetStatusBarHeight()

                    Dim h_ecsl As Integer = bounds.Bottom - bounds.Top
                    Dim found As Boolean
                    Dim someChangeinctrlccfound As Boolean = False


                    For Each CC As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values

                        Select Case CC.tipo

                            ' Controls of type 104 or 105 are only stretched and skipped. Any
                            ' other type sets someChangeinctrlccfound, which enables the relayout
                            ' after the loop.
                            Case 104, 105
                                Dim templcc As New Control
                                TryGetControl(CC.MyKeyInCollection, found, templcc)
                                If found Then templcc.Height = h_ecsl
                                Continue For
                            Case Else


                        End Select
                        someChangeinctrlccfound = True
                    Next

                    ' Same reset sequence as in display mode, but without the b condition.
                    If someChangeinctrlccfound Then
                        If ResolveKind() = CalibrationTools.LoadStatus.UMBOUNDED Then
                            RefreshLayout(False, False)
                            PropertiesPanel.FormController.ActiveControl = Nothing
                            PendingItems.Clear()
                            RefreshSelection(3, False)
                        End If
                    End If

                ' In strip chart mode the only mode-specific step is enforcing the chart's minimum
                ' size.
                Case DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART
                    ChartPane.EnforceMinimumSize()
            End Select
            ' The Boolean results are ignored. Both updates run after every real size change,
            ' whatever the mode.
            If UpdateOutsideControls(True, False) Then
            End If
            If UpdateStackedControls(True) Then
            End If
            Return True
        End If


    End Function
    ''' <summary>
    ''' inserisce tutti i punti costituenti il Filepage nello screencontent
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub UpdateBackground()

        ' With the dot flag on, the panel tiles the dot resource when no image is set, or shows
        ' the image scaled by SetScaledBackgroundImage. With the flag off, the image is stretched,
        ' or the panel falls back to the Control system colour with no image.
        If MelriZaCommonModule.FormStates(FormIndex).Flag_disegna_puntini = True Then
            If _backgroundImage Is Nothing Then
                ContentPanel.BackgroundImage = My.Resources.puntino_modifica_W1
                ContentPanel.BackgroundImageLayout = ImageLayout.Tile
            Else
                CalibrationTools.SetScaledBackgroundImage(ContentPanel, _backgroundImage)
            End If

        Else        'imposto l'immagine di sfondo
            If _backgroundImage IsNot Nothing Then
                Me.ContentPanel.BackgroundImage = Me._backgroundImage
                ContentPanel.BackgroundImageLayout = ImageLayout.Stretch

            Else
                Me.ContentPanel.BackColor = System.Drawing.SystemColors.Control
                ContentPanel.BackgroundImage = Nothing
            End If
        End If
        ' Refresh forces an immediate repaint, so the new background appears at once.
        ContentPanel.Refresh()

    End Sub

    Public Sub UpdateStatusStrip()
        ' LogEnable picks the call: True leads to DisableLogging and False to EnableLogging. The
        ' status items below read LogEnable after this call, so they show the state the call
        ' leaves behind.
        If MelriZaCommonModule.FormStates(FormIndex).LogEnable = True Then

            DisableLogging()
        Else
            EnableLogging()
        End If


        ' The three images start as Nothing. Whatever GetLogIcons leaves in them is assigned
        ' to the status items below.
        Dim back_img As Image = Nothing
        Dim write_img As Image = Nothing
        Dim var_img As Image = Nothing
        GetLogIcons(back_img, write_img, var_img)

        ' The "info" StatusStrip is looked up by name for each access. The clock, write and
        ' variable icons are shown only while LogEnable is True.
        CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.ClockIconIndex).Image = back_img
        CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.ClockIconIndex).Visible = MelriZaCommonModule.FormStates(FormIndex).LogEnable
        ' The write icon stays hidden whenever LogService.IsWriteEnabled is False, whatever
        ' LogEnable says.
        If LogService.IsWriteEnabled Then
            CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.WriteIconIndex).Image = write_img
            CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.WriteIconIndex).Visible = MelriZaCommonModule.FormStates(FormIndex).LogEnable
        Else
            CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.WriteIconIndex).Visible = False
        End If
        CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.VariableIconIndex).Image = var_img
        CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Items(CalibrationTools.VariableIconIndex).Visible = MelriZaCommonModule.FormStates(FormIndex).LogEnable
        CType(ContentPanel.Controls.Item("info"), Windows.Forms.StatusStrip).Refresh()


        Dim DataPath As String = Trim(MelriZaCommonModule.FormStates(FormIndex).Databasepath)
        Dim DataName As String = Trim(MelriZaCommonModule.FormStates(FormIndex).DatabaseName)
        Dim DataExt As String = Trim(MelriZaCommonModule.FormStates(FormIndex).DatabaseExtension)
        ' Path, name and extension are trimmed and joined with a backslash, so "data", "run" and
        ' ".db" give "data\run.db".
        Dim fname As String = DataPath & "\" & DataName & DataExt
        If ChildForm IsNot Nothing Then
            ' The child window is cast to the native or the Metro form type depending on
            ' IsMetroStyle. Both get the same icon, built from the container type, the file name
            ' and the logging state.
            If ActiveWindowProvider.IsMetroStyle = False Then
                CType(ChildForm, MelriZa.ChildForm_NATIVE).Icon = CalibrationTools.GetContainerIcon(MelriZaCommonModule.FormStates(FormIndex).ContainerType, fname, True, MelriZaCommonModule.FormStates(FormIndex).LogEnable)
            Else
                CType(ChildForm, MelriZa.ChildForm_METRO).Icon = CalibrationTools.GetContainerIcon(MelriZaCommonModule.FormStates(FormIndex).ContainerType, fname, True, MelriZaCommonModule.FormStates(FormIndex).LogEnable)
            End If
        End If

        If MelriZaCommonModule.FormStates(FormIndex).LogEnable Then
            ' The flag state from the form's item controller reaches the log only while logging is
            ' enabled.
            LogService.ApplyFlag(MelriZaCommonModule.ItemControllers(FormIndex).IsFlagged)
        End If


        ' A pending log update is flushed here so it matches the status just shown.
        If LogService.NeedsUpdate Then
            LogService.UpdateNow()
        End If

        CalibrationTools.UpdateCommandVisibility()
    End Sub

    ''' <summary>
    ''' Renumbers the controls, gathers the write order of every updatable control and sorts the
    ''' values ascending, then selects the first updatable type 6 control in that order and stops.
    ''' With orders 5, 2 and 9 where only 9 is type 6, it checks 2, then 5, then selects 9. With no
    ''' type 6 control, nothing is selected.
    ''' </summary>
    Public Sub SelectFirstEditableByOrder()
        CalibrationTools.RenumberControlsOrder(FormIndex)
        _selectedIndexes.Clear()
        For Each CC As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
            If CC.CtrlAggiornabile Then _selectedIndexes.Add(CC.OrdineScritturaPerLogStoreEChart)
        Next
        _selectedIndexes.Sort()
        For i As Integer = 0 To _selectedIndexes.Count - 1
            Dim order As Integer = _selectedIndexes(i)
            For Each cnt As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                If cnt.CtrlAggiornabile Then
                    If cnt.OrdineScritturaPerLogStoreEChart = order Then
                        If cnt.tipo = 6 Then
                            MelriZaCommonModule.ItemControllers(FormIndex).SelectControl(cnt)
                            Exit Sub
                        End If
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' selezione del controllo secondo una regole a seconda del tipo di comunicazione en egiuzione
    ''' implementazione standard
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SelectControl(ByVal b As CtrlWinClass)
        ' Focus and window activation come before the lock checks, so a locked form is still
        ' activated but its selection is not touched.
        ContentPanel.Select()
        CalibrationTools.ActivateWindowByIndex(FormIndex)
        If IsLocked Then Exit Sub
        If CalibrationTools.IsLocked Then Exit Sub



        ' While CalibrationTools is running, FlagBits 3, 4 or 5 starts control, value or slider
        ' editing. Any other value does nothing, and the Selected flags stay as they are.
        If CalibrationTools.IsRunning Then
            Select Case CalibrationTools.FlagBits
                Case 3
                    StartEditingControl(b)
                Case 4
                    StartValueEditing(b)
                Case 5
                    StartSliderEditing(b)

            End Select

        Else
            ' Holding Ctrl adds b to the existing selection. Otherwise exactly the control with
            ' b's ID ends up selected, and a flag is written only when it differs.
            If My.Computer.Keyboard.CtrlKeyDown = True Then
                b.Selected = True
            Else
                For Each controlItem As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    Dim isSelected As Boolean = (controlItem.ID = b.ID)
                    If (Not controlItem.Selected = isSelected) Then
                        controlItem.Selected = isSelected
                    End If

                Next

            End If
            ' The focused object is updated before the frame is redrawn, and mode 3 of
            ' RefreshSelection may then refresh the properties panel.
            UpdateFocusedObject(b)

            RefreshSelection(3, False)
        End If




    End Sub

    ''' <summary>
    ''' Keeps Oggetto_focusato on an updatable type 6 control. If cont itself qualifies, it takes
    ''' the focus. Otherwise a focus that already qualifies is kept.
    ''' </summary>
    Public Sub UpdateFocusedObject(ByVal cont As CtrlWinClass)

        Dim CC As CtrlWinClass
        Dim flag_trovato_il_corrispndente As Boolean

        If cont.tipo = 6 And cont.CtrlAggiornabile Then
            MelriZaCommonModule.FormStates(FormIndex).Oggetto_focusato = cont.ID
            Exit Sub
        End If

        Dim flagg As Boolean = False

        For Each CC In MelriZaCommonModule.ControlCache(FormIndex).Values
            If (CC.tipo = 6 And CC.CtrlAggiornabile) Then

                If MelriZaCommonModule.FormStates(FormIndex).Oggetto_focusato = CC.ID Then
                    flagg = True
                    Exit For
                End If
            End If
        Next


        If flagg Then
            Exit Sub
        End If

        ' Without a valid focus, the first qualifying control in cache order with an ID above
        ' cont's is used, and failing that the first with a lower ID. For cont ID 4 with
        ' qualifying IDs 2 and 7, ID 7 is chosen.
        CC = cont
        flag_trovato_il_corrispndente = False

        For Each cnt_corr As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values

            If (cnt_corr.ID > cont.ID) And (cnt_corr.tipo = 6) And cnt_corr.CtrlAggiornabile Then
                flag_trovato_il_corrispndente = True
                CC = cnt_corr
                Exit For
            End If

        Next

        If flag_trovato_il_corrispndente = False Then
            For Each cnt_corr As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values

                If (cnt_corr.ID < cont.ID) And (cnt_corr.tipo = 6) And cnt_corr.CtrlAggiornabile Then
                    flag_trovato_il_corrispndente = True
                    CC = cnt_corr
                    Exit For
                End If

            Next
        End If


        If flag_trovato_il_corrispndente Then

            Dim mycontrol2 As New Windows.Forms.Control
            Dim found As Boolean
            TryGetControl(CC.MyKeyInCollection, found, mycontrol2)
            If flag_trovato_il_corrispndente = True Then

                ' The candidate becomes the focus only if its window control is visible. Otherwise
                ' the old value remains.
                If mycontrol2.Visible Then
                    MelriZaCommonModule.FormStates(FormIndex).Oggetto_focusato = CC.ID
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Hides both the highlight box and the move handle, while HideHighlight below hides only the
    ''' box.
    ''' </summary>
    Public Sub HideSelectionMarkers()
        SetBackPictureVisible(False)
        ShowMoveHandle(False)
    End Sub

    Public Sub HideHighlight()
        SetBackPictureVisible(False)
    End Sub

    ''' <summary>
    ''' Modifica ilmap setting in base alle modiche degli attributi dei punti modificati nella collection
    ''' </summary>
    ''' <remarks>La ridefinizione viene fatta solo se ci sono delle modifiche da fare</remarks>
    Public Sub RefreshSelection(ByVal mode As Byte, Optional ByVal keepControls As Boolean = False)
        ' Compares the selected updatable controls, in cache order, with the PendingItems snapshot
        ' by key and CustomSize. A mismatch, an extra selected control, a non-empty snapshot with
        ' nothing selected, or a missing ActiveControl sets changed.
        Dim found As Boolean
        Dim selLeft As Integer
        Dim selTop As Integer
        Dim selWidth As Integer
        Dim selHeight As Integer
        Dim offsetX As Integer = 0
        Dim offsetY As Integer = 0
        Dim count As Integer = 0
        Dim visibleCount As Integer = 0
        Dim changed As Boolean = False
        Dim sizeChanged As Boolean = False
        Dim index As Integer = -1
        If MelriZaCommonModule.ControlCache.ContainsKey(FormIndex) Then
            For Each cnt As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                If cnt.CtrlAggiornabile And cnt.Selected Then
                    index += 1
                    If PendingItems.Count > index Then
                        If PendingItems(index).Text <> cnt.MyKeyInCollection Or Not PendingItems(index).Index = cnt.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) Then
                            changed = True
                            ' sizeChanged records that the CustomSize differed. Outside modes 2
                            ' and 3, that is what triggers copying the control into the properties
                            ' panel.
                            If Not PendingItems(index).Index = cnt.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible) Then sizeChanged = True
                            Exit For
                        End If
                    Else
                        changed = True
                        Exit For
                    End If
                End If
            Next
        End If
        If index = -1 And PendingItems.Count > 0 Then changed = True
        If Not changed Then
            If PropertiesPanel.FormController.ActiveControl Is Nothing Then changed = True
        End If
        If changed Then
            count = 0
            Dim showBounds As Boolean = True
            ' In calibration mode with list type 104 or 105, visible controls are not counted, so
            ' the selection frame is hidden.
            If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Select Case MelriZaCommonModule.FormStates(FormIndex).CalibrationListType
                    Case 104, 105
                        showBounds = False
                End Select
            End If
            ' keepControls True skips clearing, skips counting visible controls and skips
            ' redrawing the frame. Only the snapshot and the properties copy are updated.
            If Not keepControls Then ClearControls()
            If MelriZaCommonModule.ControlCache.ContainsKey(FormIndex) Then
                For Each cnt As CtrlWinClass In MelriZaCommonModule.ControlCache(FormIndex).Values
                    If cnt.CtrlAggiornabile Then
                        If cnt.Selected Then
                            Dim entry As SelectionEntry
                            entry.Text = cnt.MyKeyInCollection
                            entry.Index = cnt.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)
                            ' One snapshot entry is appended for each selected updatable control,
                            ' holding its key and CustomSize for the next comparison.
                            PendingItems.Add(entry)
                            count += 1
                            ' Only the first selected control is cloned into the properties panel:
                            ' always in modes 2 and 3, otherwise only when its size changed.
                            If count = 1 Then
                                Select Case mode
                                    Case 2, 3
                                        PropertiesPanel.FormController.ActiveControl = New CtrlWinClass()
                                        PropertiesPanel.FormController.ActiveControl = CType(cnt.Clone(), CtrlWinClass)
                                    Case Else
                                        If sizeChanged Then
                                            PropertiesPanel.FormController.ActiveControl = New CtrlWinClass()
                                            PropertiesPanel.FormController.ActiveControl = CType(cnt.Clone(), CtrlWinClass)
                                        End If
                                End Select
                            End If
                            If showBounds And Not keepControls Then
                                Dim ctrl As New Control
                                TryGetControl(cnt.MyKeyInCollection, found, ctrl)
                                If found AndAlso ctrl.Visible Then
                                    visibleCount += 1
                                End If
                            End If
                        End If
                    End If
                Next
            End If
            If Not keepControls Then
                If visibleCount > 0 Then
                    ' The frame comes from the selection limits. Each bar is 1 px thick: the top
                    ' bar sits 2 px above, the left bar 2 px to the left, the bottom bar just
                    ' below and the right bar at the right edge. For left 100, top 50, width 80
                    ' and height 30, these are top (100,48), left (98,50), bottom (100,80) and
                    ' right (180,50).
                    MinLimitsSel(selLeft, selTop, selWidth, selHeight)
                    _rangeMin.PosY = selTop - 2 + offsetY
                    _rangeMin.PosX = selLeft + offsetX
                    _rangeMin.Height = 1
                    _rangeMin.Width = selWidth
                    _bottomRect.PosY = selTop + selHeight + offsetY
                    _bottomRect.PosX = selLeft + offsetX
                    _bottomRect.Height = 1
                    _bottomRect.Width = selWidth
                    _leftRect.PosY = selTop + offsetY
                    _leftRect.PosX = selLeft - 2 + offsetX
                    _leftRect.Height = selHeight
                    _leftRect.Width = 1
                    _rangeDefault.PosY = selTop + offsetY
                    _rangeDefault.PosX = selLeft + selWidth + offsetX
                    _rangeDefault.Height = selHeight
                    _rangeDefault.Width = 1
                    UpdateHighlightBounds()
                    ' The close button sits above and to the left of the selection and is clamped
                    ' to 0. A 16 px button with selLeft 10 gives -6, which becomes 0.
                    Dim buttonLeft As Integer = selLeft - _closeButton.Width
                    If buttonLeft < 0 Then buttonLeft = 0
                    _closeButton.Left = buttonLeft
                    Dim buttonTop As Integer = selTop - _closeButton.Height
                    If buttonTop < 0 Then buttonTop = 0
                    _closeButton.Top = buttonTop
                    ' The move handle is shown in display mode and hidden in calibration mode, and
                    ' only when the form is not frozen and editing is enabled. Otherwise it is
                    ' left as it was.
                    If Not MelriZaCommonModule.FormStates(FormIndex).Frozen And MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then
                        If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY Then
                            ShowMoveHandle(True)
                        ElseIf MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                            ShowMoveHandle(False)
                        End If
                    End If
                Else
                    HideSelectionMarkers()
                End If
            End If
        Else
            ' With no change, the count comes from the snapshot, so the properties step below can
            ' still run.
            count = PendingItems.Count
        End If
        If count > 0 Then
            ' The properties refresh is skipped in calibration mode. Mode 1 does nothing, and mode
            ' 2 refreshes whenever ShowForm returns True.
            If MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione <> DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                Select Case mode
                    Case 1
                    Case 2
                        If PropertiesPanel.FormController.ShowForm(FormIndex) Then
                            AppContext.AppContext.PropertyController.ridefinisci_properties_da_controdamodificare(FormIndex, keepControls)
                        End If
                    Case 3
                        ' Mode 3 also needs IsFormPending and a detected change. Because of
                        ' AndAlso, ShowForm is called only when both of those hold.
                        If MelriZaCommonModule.IsFormPending AndAlso changed AndAlso PropertiesPanel.FormController.ShowForm(FormIndex) Then
                            AppContext.AppContext.PropertyController.ridefinisci_properties_da_controdamodificare(FormIndex, keepControls)
                        End If
                End Select
            End If
        End If
    End Sub

End Class
End Namespace
