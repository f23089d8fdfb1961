' Reads this window's controls from the devices on channel 0, keeps a per-device status table
' (StatusRows), builds the bottom status strip, places a red highlight frame and creates the
' editing helper controls. ReadAllDevices is the entry point for reading: it walks StatusRows from
' index 1, calls ReadWindowControls with each device name, and merges the per-device codes into
' one result. ReadWindowControls filters AppContext.AppState.ControlList to this window and passes
' each eligible control to AddressResolver.ReadControl together with two shared error counters.
' Both BuildStatusBar and InitializeControls reset StatusRows to a single placeholder row, so
' devices must be registered through AddDeviceEntry after them. InitializeControls creates
' HighlightBox, _valueTextBox and _valueSlider, so it has to run before PositionHighlight or the
' slider focus handlers are used.
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    'fare test ind selezionati
    Public Function ReadWindowControls(pTestoCommento As String, ByVal OnlyReadable As Boolean) As Integer
        ' Both counters start at zero and change only through ReadControl, which receives them on
        ' every read; the return code at the end is chosen from them alone.
        Dim AllError As Integer = 0
        Dim AllNotReadable As Integer = 0

        ' Counts only the controls for which a trace line was written, and is used only inside
        ' that trace text.
        Dim Attese As Integer = 0
        For Each TmpCtrlWin As TalvaLor.CtrlWinClass In AppContext.AppState.ControlList
            ' Each GoTo jumps straight to Next, so controls of other windows, controls that are
            ' not updatable and controls of type 1 are never read.
            If TmpCtrlWin.windowindex <> Me.WindowIndex Then GoTo SuccElement
            If TmpCtrlWin.CtrlAggiornabile = False Then GoTo SuccElement
            '21/05/26
            Select Case TmpCtrlWin.tipo
                Case 1
                    GoTo SuccElement
            End Select

            ' Controls with an empty device name are skipped without looking up any device.
            If TmpCtrlWin.DbMisBasePuro_get <> "" Then
                ' The device is looked up on channel 0 by the control's own device name, and a
                ' control is read only when that device's static table start address is valid.
                If AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(TmpCtrlWin.DbMisBasePuro_get).StaticTableStartAddress.IsOK() Then
                    ' When CheckDev is true, a blank line and then a trace line are written, with
                    ' the control title, its static table index and the running count.
                    If CalneZa.CommonModuleAC.CheckDev() Then
                        Attese += 1
                        AppContext2.AppContext.Channels(0).ECTCommObj.ServerCallResult(" ", "")
                        AppContext2.AppContext.Channels(0).ECTCommObj.ServerCallResult("rilettura ind TS di " & TmpCtrlWin.CustomTitle & " " & CStr(TmpCtrlWin.VarAddressAndSize.VarSource.StaticTableIndex) & " " & CStr(Attese), "")
                    End If

                    ' And binds tighter than Or, so this is (not OnlyReadable and not ElfOriented)
                    ' or (address not resolved and source not marked unreadable); with
                    ' OnlyReadable = True only the second half can select a control.
                    If OnlyReadable = False And AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(TmpCtrlWin.DbMisBasePuro_get).ElfOriented = False Or _
                    (TmpCtrlWin.VarAddressAndSize.AddressIsOk(AppContext.AppState.MainVariable) = False And TmpCtrlWin.VarAddressAndSize.VarSource.Illeggibile() = False) Then
                        'caso comune. Messo in plc tutto in if...
                        '17/05/12 onto element leggo se elemento aggiornabile...() qua inizio a cambiare!!!!
                        TmpCtrlWin.SettaLetturaContinua()

                        ' Cleared before the read, so a control that is filtered out just below
                        ' still ends up with RisultatoUltimaLettura = False.
                        TmpCtrlWin.RisultatoUltimaLettura = False

                        ' A Nothing or empty filter reads every control; otherwise the control's
                        ' row in StatusRows, found through CommIdListIndex, must carry the same
                        ' device name, compared case-insensitively. ReadAllDevices passes the
                        ' device name here, so only that device's controls are read.
                        Dim AggiornaDati As Boolean
                        If IsNothing(pTestoCommento) Then
                            AggiornaDati = True
                        Else
                            If pTestoCommento = "" Then
                                AggiornaDati = True
                            Else
                                AggiornaDati = (StatusRows(TmpCtrlWin.CommIdListIndex).DeviceName.ToUpper = pTestoCommento.ToUpper)
                            End If
                        End If

                        If AggiornaDati Then
                            AddressResolver.AddressResolver.ReadControl(Me.WindowIndex, TmpCtrlWin, AllError, AllNotReadable)
                            'aggiorna grafica o invia che non posso...
                        End If
                    End If
                End If
            End If
SuccElement:
        Next
        ' 2 means no errors; 1 means errors with at least one unreadable; 0 means errors while all
        ' were readable. For example, AllError = 3 with AllNotReadable = 0 gives 0.
        If AllError = 0 Then
            Return 2
        Else
            If AllNotReadable > 0 Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns False at the first control of this window, not of type 1, whose address is
    ''' unresolved and whose source is not marked unreadable; otherwise True, including when no
    ''' control matches. The device-name match here is case-sensitive, and a Nothing filter counts
    ''' as "" under VB string equality.
    ''' </summary>
    Public Function AllControlsReadable(ByVal pTestoCommento As String) As Boolean
        Dim TmpCtrlWin As TalvaLor.CtrlWinClass
        For Each TmpCtrlWin In AppContext.AppState.ControlList
            If TmpCtrlWin.windowindex <> Me.WindowIndex Then GoTo SuccElement
            If pTestoCommento = "" Or pTestoCommento = TmpCtrlWin.DbMisBasePuro_get Then
                If TmpCtrlWin.tipo <> 1 Then
                    If TmpCtrlWin.VarAddressAndSize.AddressIsOk(AppContext.AppState.MainVariable) = False And TmpCtrlWin.VarAddressAndSize.VarSource.Illeggibile() = False Then
                        Return False
                    End If
                End If
            End If
SuccElement:
        Next
        Return True
    End Function


    'è il solo punto che dovrà essere chiamato esternamente
    'richiamato dal met preaggiorna.. chiamato prima di TMR_2 di risposta
    Public Function ReadAllDevices(Optional ByVal pTestoCommento As String = "", Optional ByVal OnlyReadable As Boolean = False) As Integer
        ' 3 is kept only when no device row was read. 1 overrides any earlier value, while 2 and 0
        ' are taken only over 3. So devices giving 2 then 0 return 2, and 0 then 1 return 1.
        Dim TotiResult As Integer = 3 'nessuno
        Dim DistinctCommentUB As Integer = UBound(StatusRows)

        ' Starts at 1 because row 0 is the placeholder left by ReDim StatusRows(0) and is never
        ' filled by AddDeviceEntry.
        For I As Integer = 1 To DistinctCommentUB
            Dim TmpIdDev As String = StatusRows(I).DeviceName
            If TmpIdDev = "" Then Continue For
            'aggiorno il device
            If pTestoCommento = "" Or TmpIdDev.ToUpper = pTestoCommento.ToUpper Then
                If AppContext2.AppContext.Channels(0).ECTCommObj.DevIDVAR(TmpIdDev).StaticTableStartAddress.IsOK Then
                    Dim TmpRez As Integer = ReadWindowControls(TmpIdDev, OnlyReadable)
                    ' After a read that ended in code 1 or 2, the window's bitmask is reset,
                    ' pending updates are dropped and the selection is rebuilt; code 0 leaves all
                    ' three alone.
                    Select Case TmpRez
                        Case 1, 2
                            ControlValidation.BitMaskHelper.ResetWindow(Me.WindowIndex)
                            If PendingUpdates IsNot Nothing Then PendingUpdates.Clear()
                            RebuildSelection(3, False)
                    End Select
                    ' Merges this device's code into TotiResult as described at its declaration.
                    Select Case TmpRez
                        Case 2
                            If TotiResult = 3 Then TotiResult = 2
                        Case 1
                            TotiResult = 1
                        Case 0
                            If TotiResult = 3 Then TotiResult = 0
                    End Select
                End If
                ' Runs for every matching device row, even when the device's static table address
                ' is not valid and nothing was read.
                RefreshWindowControls(TmpIdDev, OnlyReadable)
            End If
        Next
        Return TotiResult
    End Function
    'ricerca commid in mitabella, ritorna elemento 0 in caso di richiesta commenti senza DevaddressID
    Public Function FindDeviceIndex(ByVal pCtrlWin As TalvaLor.CtrlWinClass) As Integer
        Dim DistinctCommentUB As Integer = UBound(StatusRows)
        Dim I As Integer
        For I = 0 To DistinctCommentUB
            If StatusRows(I).DeviceName = pCtrlWin.DbMisBasePuro_get Then
                Return I
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Same search as FindDeviceIndex but with a name passed in. When a name was added twice, the
    ''' lower index is returned.
    ''' </summary>
    Public Function FindDeviceIndexByName(ByVal pCommId As String) As Integer
        Dim DistinctCommentUB As Integer = UBound(StatusRows)
        Dim I As Integer
        For I = 0 To DistinctCommentUB
            If StatusRows(I).DeviceName = pCommId Then
                Return I
            End If
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Appends a row at UBound + 1, so after a reset the first device gets index 1. The array is
    ''' copied on each call and duplicate names are not checked.
    ''' </summary>
    Public Function AddDeviceEntry(ByVal pNomeComando As String, ByVal pComandiDisponibili As Integer) As Integer
        Dim nID As Integer = UBound(StatusRows) + 1
        ReDim Preserve StatusRows(nID)
        StatusRows(nID).DeviceName = pNomeComando
        StatusRows(nID).DeviceId = pComandiDisponibili
        StatusRows(nID).Enabled = True


        'v001 deve essere serializzata la count...
        AppContext.AppState.FormStates(Me.WindowIndex).CommIDListCount = nID


        Return nID
    End Function
    ''' <summary>
    ''' Indexes above UBound give False instead of an error; a negative index still raises
    ''' IndexOutOfRangeException.
    ''' </summary>
    Public Function IsDeviceEnabled(ByVal pComId As Integer) As Boolean
        If pComId <= UBound(StatusRows) Then Return StatusRows(pComId).Enabled
        Return False
    End Function
    ''' <summary>
    ''' There is no bounds check, so an index outside StatusRows raises IndexOutOfRangeException;
    ''' SetDeviceLabel and GetDeviceId behave the same way.
    ''' </summary>
    Public Function GetDeviceLabel(ByVal pComId As Integer) As String
        Return StatusRows(pComId).Label
    End Function
    Public Sub SetDeviceLabel(ByVal pComId As Integer, ByVal pValue As String)
        StatusRows(pComId).Label = pValue
    End Sub
    Public Function GetDeviceId(ByVal pComId As Integer) As Integer
        Return StatusRows(pComId).DeviceId
    End Function

    ''' <summary>
    ''' Reuses the StatusStrip named "info" when Screen already has one, then clears and refills its
    ''' items. Calling it again therefore rebuilds the items instead of adding a second strip, but
    ''' it also drops every registered device row.
    ''' </summary>
    Public Sub BuildStatusBar()

        Dim InfoDeclCreated As Boolean = False

        ' Only Screen's direct children are searched for the name "info".
        For Each TmpC As Windows.Forms.Control In Screen.Controls
            If TmpC.Name = "info" Then
                InfoDeclCreated = True
                Exit For
            End If
        Next
        If InfoDeclCreated = False Then
            Dim vvStatusBar As New Windows.Forms.StatusStrip
            vvStatusBar.Name = "info"
            vvStatusBar.Dock = DockStyle.Bottom
            vvStatusBar.Enabled = True
            vvStatusBar.Visible = True
            vvStatusBar.ShowItemToolTips = True
            Screen.Controls.Add(vvStatusBar)
            CType(Screen.Controls("info"), StatusStrip).Refresh()
            Screen.Refresh()
        End If

        ' Drops all device rows; AddDeviceEntry has to be called again before ReadAllDevices finds
        ' anything to read.
        ReDim StatusRows(0)

        ' Clearing first keeps repeated calls from piling up duplicate items.
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Clear()

        Dim ImmagineOutsideControls As New ToolStripLabel
        ImmagineOutsideControls.Name = "outsidecontrolsimage"
        ImmagineOutsideControls.Image = My.Resources.outside
        ImmagineOutsideControls.AutoSize = True
        ' Both warning icons start hidden and only get their translated tooltip here.
        ImmagineOutsideControls.Visible = False
        ImmagineOutsideControls.ToolTipText = AppContext2.AppContext.Translate("ToolTip", "SOMECONTROLSAREOUTSIDEBOUNDARIES", Nothing)
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(ImmagineOutsideControls)

        Dim ImmagineStackedControls As New ToolStripLabel
        ImmagineStackedControls.Name = "stackedcontrolsimage"
        ImmagineStackedControls.Image = My.Resources.layers
        ImmagineStackedControls.AutoSize = True
        ImmagineStackedControls.Visible = False
        ImmagineStackedControls.ToolTipText = AppContext2.AppContext.Translate("ToolTip", "SOMECONTROLSARESTACKED", Nothing)
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(ImmagineStackedControls)

        Dim Immagine1 As Image = Nothing
        Dim Immagine2 As Image = Nothing
        Dim Immagine3 As Image = Nothing
        ' Any image that GetClockImages does not assign stays Nothing and is still added as an
        ' item, so the three recorded positions do not depend on which images exist.
        GetClockImages(Immagine1, Immagine2, Immagine3)
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(Immagine1)

        ' Count - 1 right after each Add gives the position of the item just added. With the two
        ' warning icons in front, the clock lands at 2, the next item at 3 and the page image at
        ' 4.
        Common.WindowManager.PlayLogIndex = _
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Count - 1

        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(Immagine2)
        Common.WindowManager.PortIndicatorIndex = _
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Count - 1

        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(Immagine3)
        Common.WindowManager.PageIndex = _
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Count - 1

        Dim ImmagineSmoothingLevel As New ToolStripDropDownButton
        ImmagineSmoothingLevel.Name = "SMOOTHINGLEVEL"
        ImmagineSmoothingLevel.Text = Trim(AppContext2.AppContext.Translate("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & AppContext.AppState.FormStates(Me.WindowIndex).SmoothingLevel.ToString

        ' Adds eleven entries, 0 through 10, each using its own level as its text and all handled
        ' by OnSmoothingLevelClicked.
        For I As Integer = 0 To 10
            Dim TmpItem As System.Windows.Forms.ToolStripItem = ImmagineSmoothingLevel.DropDownItems.Add(I.ToString)
            AddHandler TmpItem.Click, AddressOf OnSmoothingLevelClicked
        Next
        CType(Screen.Controls.Item("info"), StatusStrip).Items.Add(ImmagineSmoothingLevel)

    End Sub
    Private Sub OnSmoothingLevelClicked(ByVal sender As Object, ByVal e As EventArgs)
        ' The clicked item's text is the level it was created with, so CInt turns it back into 0
        ' to 10.
        Dim Tmpstr As String = CType(sender, ToolStripItem).Text
        Common.WindowManager.SetSmoothingLevel(Me.WindowIndex, CInt(Tmpstr))
        ' The label is rebuilt from the stored FormStates value after SetSmoothingLevel, not from
        ' the clicked text.
        CType(Screen.Controls("info"), StatusStrip).Items("SMOOTHINGLEVEL").Text = Trim(AppContext2.AppContext.Translate("StatusBar_frmWinEditor", "SMOOTHINGLEVEL", Nothing)) & ": " & AppContext.AppState.FormStates(Me.WindowIndex).SmoothingLevel.ToString
    End Sub

    ''' <summary>
    ''' The outputs are assigned only on some paths: with LogEnable off, nothing is written and the
    ''' caller's values are kept, which are Nothing in BuildStatusBar.
    ''' </summary>
    Public Sub GetClockImages(ByRef Immagine1 As Image, ByRef Immagine2 As Image, ByRef Immagine3 As Image)
        Dim TrovatoPulsCicloAperto As Boolean = False
        Dim TrovatoPulsCicloChiuso As Boolean = False

        If AppContext.AppState.FormStates(Me.WindowIndex).LogEnable Then
            If AppContext.AppState.WindowStates(Me.WindowIndex).LcdMode = False Then
                Select Case AppContext.AppState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        ' Only the first control of this window decides: type 104 or 105 marks
                        ' closed cycle, any other type marks open cycle. A window with no matching
                        ' control leaves both flags False.
                        If AppContext.AppState.FormStates(Me.WindowIndex).QuantitaOggettiFinestra > 0 Then
                            For Each TmpCtrlWin As TalvaLor.CtrlWinClass In AppContext.AppState.ControlList
                                If TmpCtrlWin.windowindex = Me.WindowIndex Then
                                    Select Case TmpCtrlWin.tipo
                                        Case 104, 105
                                            TrovatoPulsCicloChiuso = True
                                            TrovatoPulsCicloAperto = False
                                            Exit For
                                        Case Else
                                            TrovatoPulsCicloAperto = True
                                            Exit For
                                    End Select
                                End If
                            Next
                        End If
                    Case Else
                        TrovatoPulsCicloAperto = True

                End Select

                ' For open cycle, CentralizedIcon chooses the running or still clock, and the
                ' second image depends on ProgramsIcon and ProgramsIconActive.
                If TrovatoPulsCicloAperto Then
                    If ChannelLogger.CentralizedIcon = True Then
                        Immagine1 = My.Resources.ClockWorking
                    Else
                        Immagine1 = My.Resources.ClockStill
                    End If
                    If ChannelLogger.ProgramsIcon = True Then
                        If ChannelLogger.ProgramsIconActive = True Then
                            Immagine2 = My.Resources.forogrammiATTIVO
                        Else
                            Immagine2 = My.Resources.forogrammi
                        End If
                    Else
                        Immagine2 = Nothing
                    End If

                ElseIf TrovatoPulsCicloChiuso Then
                    ' With neither flag set, both of the first two images are left as the caller
                    ' passed them; only closed cycle clears them.
                    Immagine1 = Nothing
                    Immagine2 = Nothing
                End If
                ' Outside LCD mode the page image is set on every path.
                Immagine3 = My.Resources.page
            Else
                ' Same first-control test as above, but type 104 or 105 only clears the open flag.
                Select Case AppContext.AppState.FormStates(Me.WindowIndex).Sottomodalita_comunicazione
                    Case MelriZa.DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                        If AppContext.AppState.FormStates(Me.WindowIndex).QuantitaOggettiFinestra > 0 Then
                            For Each TmpCtrlWin As TalvaLor.CtrlWinClass In AppContext.AppState.ControlList
                                If TmpCtrlWin.windowindex = Me.WindowIndex Then
                                    Select Case TmpCtrlWin.tipo
                                        Case 104, 105
                                            TrovatoPulsCicloAperto = False
                                            Exit For
                                        Case Else
                                            TrovatoPulsCicloAperto = True
                                            Exit For
                                    End Select
                                End If
                            Next
                        End If
                    Case Else
                        TrovatoPulsCicloAperto = True

                End Select

                ' In LCD mode the clock state comes from CentralizedLcd, and the second and third
                ' images are always Nothing.
                If TrovatoPulsCicloAperto Then
                    If ChannelLogger.CentralizedLcd = True Then
                        Immagine1 = My.Resources.ClockWorking
                    Else
                        Immagine1 = My.Resources.ClockStill
                    End If

                Else
                    Immagine1 = Nothing
                End If
                Immagine2 = Nothing
                Immagine3 = Nothing
            End If
        End If

    End Sub
    ''' <summary>
    ''' Right2 and Bottom2 hold width and height, not edges. When HighlightBox is hidden, Tmp_xyB
    ''' stays at its default, so a visible control almost always gets the box moved onto it.
    ''' </summary>
    Public Sub PositionHighlight(ByVal pCtrlWin As TalvaLor.CtrlWinClass)
        Dim Tmp_xyB, Tmp_xyC As CalibrationLayout.BoxBounds

        If HighlightBox.Visible = True Then
            Tmp_xyB.Left2 = HighlightBox.Left
            Tmp_xyB.Top2 = HighlightBox.Top
            Tmp_xyB.Right2 = HighlightBox.Width
            Tmp_xyB.Bottom2 = HighlightBox.Height
        End If

        Dim FOUND As Boolean
        Dim TmpControllo As New Windows.Forms.Control

        ' TryGetControl looks the control up by its collection key and reports through FOUND
        ' whether it was found.
        TryGetControl(pCtrlWin.MyKeyInCollection, FOUND, TmpControllo)

        If FOUND Then
            If pCtrlWin.CtrlAggiornabile And TmpControllo.Visible Then
                ' Grows the rectangle by _levelCount on every side. A control at (100,50) sized
                ' 80x20 with _levelCount = 3 gives a box at (97,47) sized 86x26.
                Tmp_xyC.Top2 = TmpControllo.Top - _levelCount
                Tmp_xyC.Left2 = TmpControllo.Left - _levelCount
                Tmp_xyC.Bottom2 = TmpControllo.Height + (_levelCount * 2)
                Tmp_xyC.Right2 = TmpControllo.Width + (_levelCount * 2)
                ' An unchanged rectangle leaves the box alone, so repeated calls for the same
                ' control do not hide and re-show it.
                If (Tmp_xyC.Left2 = Tmp_xyB.Left2) = False Or (Tmp_xyC.Top2 = Tmp_xyB.Top2) = False Or (Tmp_xyC.Right2 = Tmp_xyB.Right2) = False Or (Tmp_xyC.Bottom2 = Tmp_xyB.Bottom2) = False Then
                    HighlightBox.Visible = False
                    HighlightBox.Top = Tmp_xyC.Top2
                    HighlightBox.Left = Tmp_xyC.Left2
                    HighlightBox.Height = Tmp_xyC.Bottom2
                    HighlightBox.Width = Tmp_xyC.Right2
                    ' Sent to the back of Screen's z-order, so a sibling control draws over it and
                    ' the red shows only as a _levelCount-pixel frame.
                    HighlightBox.SendToBack()
                    HighlightBox.Visible = True
                End If
            Else
                ' The box is hidden for controls that are not updatable or not visible, and below
                ' for keys that are not found.
                HighlightBox.Visible = False
            End If
        Else
            HighlightBox.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Creates the helper controls and adds them to Screen, resets the undo, redo and
    ''' pending-update stores, builds every control of this window, and resets StatusRows. It must
    ''' precede any use of HighlightBox, _valueTextBox or _valueSlider.
    ''' </summary>
    Public Sub InitializeControls()
        LastKeyTick = 0

        PendingUpdates = New List(Of CalibrationLayout.PendingUpdate)
        _pingCounter = 0
        _lastHeight = 0

        _undoHistory = New Collection
        _redoHistory = New Collection

        _hintTip = New ToolTip
        With _hintTip
            ' The tooltip delays are in milliseconds.
            .AutoPopDelay = 5000
            .InitialDelay = 500
            .ReshowDelay = 250
            .ShowAlways = True
        End With


        ControlsByKey = New Collection


        _actionButton = New Windows.Forms.Button
        With _actionButton
            .Name = "moveme"
            .Visible = False
            .TabStop = False
            .Image = My.Resources.move6
            .Width = 22
            .Height = 22
            AddHandler .MouseDown, AddressOf OnLeftClickAction
        End With
        Screen.Controls.Add(_actionButton)


        _selectionBox = New MelriZa.MyPictureBox
        _selectionBox.Name = "areasel"
        _selectionBox.BorderStyle = BorderStyle.None
        ' An alpha of 120 out of 255 makes the selection area see-through blue; the configuration
        ' area below uses the same alpha with green.
        _selectionBox.BackColor = Color.FromArgb(120, Color.Blue)
        SetTopMarkerVisible(False)
        _selectionBox.TabStop = False
        AddHandler _selectionBox.MouseDown, AddressOf OnSelectorMouseDown
        AddHandler _selectionBox.MouseMove, AddressOf OnSelectorMouseMove
        Screen.Controls.Add(_selectionBox)

        _configAreaBox = New MelriZa.MyPictureBox
        _configAreaBox.Name = "areaconf"
        _configAreaBox.BorderStyle = BorderStyle.FixedSingle
        _configAreaBox.BackColor = Color.FromArgb(120, Color.Green)
        SetBottomMarkerVisible(False)
        _configAreaBox.TabStop = False
        AddHandler _configAreaBox.MouseDown, AddressOf OnMouseDown
        Screen.Controls.Add(_configAreaBox)


        ' The four draw styles start identical, red and inactive.
        _primaryVariable = New AppContext.AppState.DrawStyle
        _primaryVariable.Pen = Pens.Red
        _primaryVariable.Brush = Brushes.Red
        _primaryVariable.IsActive = False

        _leftBounds = New AppContext.AppState.DrawStyle
        _leftBounds.Pen = Pens.Red
        _leftBounds.Brush = Brushes.Red
        _leftBounds.IsActive = False

        _bottomBounds = New AppContext.AppState.DrawStyle
        _bottomBounds.Pen = Pens.Red
        _bottomBounds.Brush = Brushes.Red
        _bottomBounds.IsActive = False

        _quaternaryVariable = New AppContext.AppState.DrawStyle
        _quaternaryVariable.Pen = Pens.Red
        _quaternaryVariable.Brush = Brushes.Red
        _quaternaryVariable.IsActive = False

        Screen.RollToolBar_R.Visible = False
        Screen.RollToolBar_R.Height = 25
        Screen.ROLLTOOLBAR_R_GALLERYTAB.Visible = False
        StripChart = New DisplayHost.Panels.StripChart(Me)
        HighlightBox = New Windows.Forms.PictureBox
        With HighlightBox
            .Name = "EvidenziatoreErrore"
            .TabStop = False
            .Visible = False
            .BackColor = Color.Red
        End With
        Screen.Controls.Add(HighlightBox)
        _valueTextBox = New Windows.Forms.TextBox
        With _valueTextBox
            .Name = "EditFreedom"
            .TabStop = False
            .Visible = False
            .ForeColor = Color.White
            .BackColor = Color.Blue
        End With
        Screen.Controls.Add(_valueTextBox)

        ' The text box forwards double-clicks, keys, text changes, the wheel and mouse-down to the
        ' shared editing handlers; HandleKeyPress is also attached to the slider.
        AddHandler _valueTextBox.DoubleClick, AddressOf OnPollTick
        AddHandler _valueTextBox.KeyPress, AddressOf HandleKeyPress
        AddHandler _valueTextBox.KeyDown, AddressOf HandleKeyDown
        AddHandler _valueTextBox.KeyUp, AddressOf HandleKeyUp
        AddHandler _valueTextBox.TextChanged, AddressOf HandleFocusCheck
        AddHandler _valueTextBox.MouseWheel, AddressOf OnMouseWheel2
        AddHandler _valueTextBox.MouseDown, AddressOf OnMiddleMouseDown


        _valueSlider = New MelriZa.Controllo_SliderDouble
        With _valueSlider
            .Name = "Slif"
            .TabStop = False
            .Visible = False
        End With
        Screen.Controls.Add(_valueSlider)
        AddHandler _valueSlider.SD_MySlider_KeyPress, AddressOf HandleKeyPress
        AddHandler _valueSlider.SD_MySlider_ValueChanged, AddressOf OnSliderChanged
        AddHandler _valueSlider.GotFocus, AddressOf OnSliderGotFocus
        AddHandler _valueSlider.SD_MySlider_GotFocus, AddressOf OnSliderGotFocus
        AddHandler _valueSlider.LostFocus, AddressOf OnSliderLostFocus

        'array cache
        EditedControl = New TalvaLor.CtrlWinClass
        Dim TmpCtrlWin As TalvaLor.CtrlWinClass
        For Each TmpCtrlWin In AppContext.AppState.ControlList
            If TmpCtrlWin.windowindex = Me.WindowIndex Then
                ' Builds only the controls whose windowindex is this window, by their collection
                ' key.
                BuildControl(TmpCtrlWin.MyKeyInCollection)
            End If
        Next

        _hintTip.Active = True


        'array solo nn a null
        ReDim StatusRows(0)


        ' Called after all controls are built and before StatusRows is filled by AddDeviceEntry.
        FormManagement.FormManager.HideProperties(False)

        AppContext.AppState.FormStates(Me.WindowIndex).StatoLogEnable_StripChart = False

    End Sub

    ''' <summary>
    ''' With ClickAndType = 1, the text box's current text is applied to EditedControl when the
    ''' slider gets focus. The handler is attached to both focus events.
    ''' </summary>
    Public Sub OnSliderGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If AppContext.AppState.ClickAndType = 1 Then
            Dim TmpNewValue As String = _valueTextBox.Text
            ApplyControlValue(EditedControl, TmpNewValue)

        End If
    End Sub
    ''' <summary>
    ''' If Screen has no active control, the exception is logged and the name becomes "", which ends
    ''' the edit.
    ''' </summary>
    Public Sub OnSliderLostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ActiveControlName As String
        Try
            ActiveControlName = Screen.ActiveControl.Name
        Catch ex As Exception
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            ActiveControlName = ""
        End Try
        ' Moving focus between the slider and the text box keeps the edit open; focus going
        ' anywhere else calls EndValueEdit.
        Select Case ActiveControlName
            Case _valueSlider.Name, _valueTextBox.Name
                Exit Sub
            Case Else
                EndValueEdit()

        End Select
    End Sub

End Class
End Namespace
