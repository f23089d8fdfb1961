' Sends edited control values and bit changes to the first device's memory for one display form,
' and also lays out and resets the form's controls in the editor. Queued writes go one at a time
' through ProcessNextWrite: it converts the text, writes it between SCO_EnWren and SCO_DisWren,
' and then marks the matching cached control for a fresh read. ApplyBitFlags follows the same
' write path but changes single bits of the control's original value. Both turn off
' AppContext.FromOffsetUpdaterEnabled and wait for the polling worker before writing, and restore
' the saved flag in a Finally. ArrangeControls uses the tmp_alignment scratch fields of the form's
' cached controls, which ResetAlignmentValues clears before and after each use.
Imports App.DeviceStatus
Imports TalvaLor
Imports MelriZa
Imports MelriZa.DisplayFormStateClass
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports CalneZa.MathModule
Imports CalneZa.StringModule
Imports MelriZaCommon

Namespace DisplayEditor
    Partial Friend Class DisplayController
        ''' <summary>
        ''' This is a re-entrancy guard for ProcessNextWrite. It is set only while a write is in
        ''' progress.
        ''' </summary>
        ''' <summary>
        ''' Items are handled head-first, one per ProcessNextWrite call.
        ''' </summary>

        Private Function ProcessNextWrite() As Boolean

            ' Returns False when nothing was done, either because a write is already running or
            ' the queue is empty, so a caller can loop until False. The calibration read-only
            ' check comes before the flag is set and returns True without touching the queue.
            If Me._isRefreshing Then
                Return False
            End If
            If Me.PendingWrites.Count = 0 Then
                Return False
            End If

            Dim writeItem As BookWritingClass = Me.PendingWrites.Item(0)
            Dim writeControl As CtrlWinClass = writeItem.GetControl
            Dim ComandoIRQ As String = writeItem.GetContentToWrite
            If MelriZaCommonModule.FormStates(CInt(writeControl.windowindex)).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                If MelriZaCommonModule.FormStates(CInt(writeControl.windowindex)).Base.ReadOnlyFlag Then
                    Return True
                End If
            End If
            ' From here the flag and the disabled offset updater are both undone in the outer
            ' Finally, even if the conversion or the write throws.
            Me._isRefreshing = True
            Dim VariabileOutput As String = "0x" & writeControl.DatoHex_Originale
            Dim AddressoutputNO0x As String = ""
            Dim OldFromOffsetUpdaterEnabled As Boolean = AppContext.AppContext.FromOffsetUpdaterEnabled
            AppContext.AppContext.FromOffsetUpdaterEnabled = False
            Try
            ' Lets any pending polling work finish before the device is written.
            ApplicationRuntime.PollingModule.WaitForPendingWorker()
            Dim ro1 As UInt64
            ' ro1 stays 0 outside calibration mode, and GetChannelAddress then gets 0 as its
            ' second argument.
            If MelriZaCommonModule.FormStates(CInt(writeControl.windowindex)).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                ro1 = ApplicationRuntime.PollingModule.GetCalibrationAddress(AppContext.AppContext.MainForm, writeControl).ReadOnlyAddressValue
            End If
            Dim ScaledValue As Double
            Dim VariabileValue As String = ComandoIRQ
            ' ConvertInput fills ScaledValue for the slider, VariabileValue as the normalised
            ' display text and AddressoutputNO0x as the hex to write. The next line drops the
            ' first two characters, so a value such as "0x1A2B" becomes "1A2B".
            If Me.ConvertInput(writeControl, ComandoIRQ, True, ScaledValue, VariabileValue, AddressoutputNO0x) Then
                AddressoutputNO0x = Mid(AddressoutputNO0x, 3)
                If writeControl.DbMisBasePuro_get <> "_PPCI_244_" Then
                    ' Write enable is skipped only for the base named "_PPCI_244_". The Finally
                    ' below disables it again on every path, including a failed address lookup or
                    ' write.
                    AppContext.AppContext.Devices(0).ECTCommObj.SCO_EnWren()
                End If
                Dim Indirizzo As New AddressS
                Try
                Indirizzo = ApplicationRuntime.PollingModule.GetChannelAddress(writeControl, ro1).Clone
                ' The write happens only for a valid address, and the 10 ms sleep follows it
                ' before write enable is dropped.
                If Indirizzo.IsOK Then
                    AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_Hex_versioni(writeControl.DbMisBasePuro_get, Indirizzo.ReadOnlyAddressValue, AddressoutputNO0x, writeControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), 4, 20)
                    Threading.Thread.Sleep(10)
                End If
                Finally
                If writeControl.DbMisBasePuro_get <> "_PPCI_244_" Then
                    AppContext.AppContext.Devices(0).ECTCommObj.SCO_DisWren()
                End If
                End Try

                ' Finds the first cached control with the same key as the written one; only that
                ' one is updated.
                For Each cachedControl As CtrlWinClass In MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values
                    If cachedControl.MyKeyInCollection = writeControl.MyKeyInCollection Then

                        ' Records the start and size of the changed memory area in the form's
                        ' calibration state. GetChangedBufferInfo compares the old value ("0x"
                        ' plus the original hex) with the new hex, and the result is sent to the
                        ' main menu.
                        MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).CalibrazionePassaggio.ChangedMemoryAreaStartAddress = CUInt(Indirizzo.ReadOnlyAddressValue)
                        MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).CalibrazionePassaggio.ChangedMemoryAreaSize = writeControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible)

                        Dim Aggiornamenti As CalneZa.EvneZa.ModifiedByteInfo() = AppContext.AppContext.Devices(0).ECTCommObj.GetChangedBufferInfo(writeControl.DbMisBasePuro_get, writeControl.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), CInt(writeControl.VarAddressAndSize.VarSource.CalibrationOffset), VariabileOutput, AddressoutputNO0x)
                        CalibrationMessaging.CalibrationNotifier.SendCalibrationDataToMainMenu(MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).CalibrazionePassaggio, 1300, Aggiornamenti)
                        ' Turns on continuous reading and clears the last read result, so the
                        ' control shows the device value on the next poll instead of the typed
                        ' one.
                        cachedControl.SettaLetturaContinua()
                        cachedControl.RisultatoUltimaLettura = False
                        ' The control's text is rewritten only when conversion changed what the
                        ' user typed. Exceptions from either handler are swallowed, so a display
                        ' failure cannot stop the item from being dequeued.
                        If ComandoIRQ <> VariabileValue Then
                            Try
                                Dim textHandler As New ControlTextHandler(AddressOf Me.SetFreedomText)
                                textHandler.Invoke(cachedControl, VariabileValue)
                            Catch ex As Exception

                            End Try
                        End If
                        Try
                            Dim scaleHandler As New ControlScaleHandler(AddressOf Me.SetFreedomSliderValue)
                            scaleHandler.Invoke(cachedControl, ScaledValue)
                        Catch ex As Exception

                        End Try
                        Exit For
                    End If
                Next
            End If
            ' The head item is removed whether or not ConvertInput succeeded. It stays queued only
            ' if an exception leaves the Try before this line.
            Me.PendingWrites.RemoveAt(0)
            Finally
            AppContext.AppContext.FromOffsetUpdaterEnabled = OldFromOffsetUpdaterEnabled
            Me._isRefreshing = False
            End Try

            Return True

        End Function
        ''' <summary>
        ''' Turns an engineering value into a hex string for 4-byte (Single) or 8-byte (Double)
        ''' variables, after scaling it back to original units through CustomScaling. Any other size
        ''' sets unsupported and returns "0".
        ''' </summary>
        Private Function FormatScaledHex(ByVal item As CtrlWinClass, ByVal value As Double, ByRef unsupported As Boolean) As String
            unsupported = False

            Dim Bufferino() As Byte
            Dim Bufferino1() As Byte
            Select Case (item.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
                Case 4
                    Dim FloatBufferino As Single = CSng(value)
                    FloatBufferino = item.CustomScaling.IngToIng_Scaled_to_Orig_X_Single(FloatBufferino, False)
                    ' BitConverter gives the bytes in machine order. For example, a Single of 1.0
                    ' on a little-endian machine gives 00 00 80 3F.
                    Bufferino = BitConverter.GetBytes(FloatBufferino)
                Case 8
                    Dim DoubleBufferino As Double = CDbl(value)
                    DoubleBufferino = item.CustomScaling.IngToIng_Scaled_to_Orig_X_Double(DoubleBufferino, False)
                    Bufferino = BitConverter.GetBytes(DoubleBufferino)
                Case Else
                    unsupported = True
                    Return "0"
            End Select

            ' The buffer is one element longer than the size, and the bytes are copied from index
            ' 1 because FromOneBasedByteArrayToHexString takes a one-based array; index 0 is not
            ' used.
            ReDim Bufferino1(item.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
            Array.Copy(Bufferino, 0, Bufferino1, 1, item.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible))
            Dim NewVarContent As String = ""
            ' An empty device base name gives an empty string rather than hex.
            If item.DbMisBasePuro_get <> "" Then
                NewVarContent = FromOneBasedByteArrayToHexString(item.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), True, Bufferino1)
            End If

            Return NewVarContent
        End Function
        ''' <summary>
        ''' Reverses the byte order of a hex string by pairs: "1A2B3C" becomes "3C2B1A". An odd
        ''' trailing character is dropped ("ABC" gives "AB"), and an empty string gives "".
        ''' </summary>
        Private Function ReverseHexBytes(ByVal hexText As String) As String
            Dim result As String = ""
            For i As Integer = 0 To hexText.Length - 2 Step 2
                result = hexText.Substring(i, 2) & result
            Next

            Return result
        End Function
        ''' <summary>
        ''' Sets or clears the bits listed in bitList, separated by commas, in the control's
        ''' original value and writes the whole value back to the device. Unlike ProcessNextWrite it
        ''' does not check or set _isRefreshing.
        ''' </summary>
        Private Sub ApplyBitFlags(ByVal item As CtrlWinClass, ByVal bitList As String, ByVal operation As BitOperation)
            Dim oldFromOffsetUpdaterEnabled As Boolean = AppContext.AppContext.FromOffsetUpdaterEnabled
            AppContext.AppContext.FromOffsetUpdaterEnabled = False
            Try
            ApplicationRuntime.PollingModule.WaitForPendingWorker()
            Dim ro1 As UInt64
            ' In calibration mode a read-only form exits at once with nothing written; otherwise
            ' the calibration address is fetched for the channel lookup.
            If MelriZaCommonModule.FormStates(item.windowindex).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                If MelriZaCommonModule.FormStates(item.windowindex).Base.ReadOnlyFlag Then
                    Exit Sub
                Else
                    ro1 = ApplicationRuntime.PollingModule.GetCalibrationAddress(AppContext.AppContext.MainForm, item).ReadOnlyAddressValue

                End If
            End If


            ' The current value is taken from the control's original hex, so bits not listed keep
            ' their last read state.
            Dim numero As UInteger = ValEsa("0x" & item.DatoHex_Originale)
            Try
                ' Each entry must convert with CByte. An entry such as "x" or "300" throws, and
                ' the toast then shows the whole list and nothing is written, because numero is
                ' local.
                Dim bitParts() As String = Split(bitList, ",")
                For partIndex As Integer = 0 To bitParts.Length - 1
                    Dim bitText As String = bitParts(partIndex)
                    If operation = BitOperation.ON Then
                        Setta_Bit_on(numero, CByte(bitText))
                    Else
                        Setta_Bit_off(numero, CByte(bitText))
                    End If
                Next
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Dim messageArgs() As String = {bitList}
                ClientHelpers.ClientUtilityModule.ShowToast(AppContext.AppContext.LoadPhrase("MsgBox", "MSG" & Format$(160, "#0"), messageArgs))
                Exit Sub
            End Try

            ' The same write-enable bracket as in ProcessNextWrite, with the same "_PPCI_244_"
            ' exception and the disable in a Finally.
            If item.DbMisBasePuro_get <> "_PPCI_244_" Then
                AppContext.AppContext.Devices(0).ECTCommObj.SCO_EnWren()
            End If
            Dim Indirizzo As New AddressS
            Try
            Indirizzo = ApplicationRuntime.PollingModule.GetChannelAddress(item, ro1).Clone
            If Indirizzo.IsOK Then
                Dim FlagBigEndian As Boolean = False
                ' Conversion types 512 and 768 force FlagBigEndian to False. Every other type
                ' takes LSBMSB from the device's variable entry for this base name.
                Select Case item.CustomConversionANDType
                    Case 512, 768
                        FlagBigEndian = False
                    Case Else
                        FlagBigEndian = AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR.Item(item.DbMisBasePuro_get).LSBMSB
                End Select


                AppContext.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(item.DbMisBasePuro_get, Indirizzo.ReadOnlyAddressValue, numero, item.VarAddressAndSize.VarSource.CustomSize(MelriZaCommonModule.IsGridVisible), FlagBigEndian)
                Threading.Thread.Sleep(10)
            End If
            Finally
            If item.DbMisBasePuro_get <> "_PPCI_244_" Then
                AppContext.AppContext.Devices(0).ECTCommObj.SCO_DisWren()
            End If
            End Try


            ' Marks the matching cached control for a fresh continuous read so the changed bits
            ' show up.
            For Each cachedControl As CtrlWinClass In MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values
                If cachedControl.MyKeyInCollection = item.MyKeyInCollection Then
                    cachedControl.SettaLetturaContinua()
                    cachedControl.RisultatoUltimaLettura = False
                    Exit For
                End If
            Next
            Finally
                ' Every path, including the read-only and bad bit list exits, passes here, so the
                ' updater flag is always restored.
                AppContext.AppContext.FromOffsetUpdaterEnabled = oldFromOffsetUpdaterEnabled
            End Try
        End Sub
        ''' <summary>
        ''' Hides the form's loading picture.
        ''' </summary>
        Public Sub HidePlaceholder(ByVal item As CtrlWinClass)
            Me._loadingPicture.Visible = False
        End Sub
        Public Sub OnControlChanged(ByVal item As CtrlWinClass)
        End Sub
        ''' <summary>
        ''' Assigns only when the text differs, so an unchanged value leaves the control untouched.
        ''' </summary>
        Private Sub SetLabelText(ByVal target As Label, ByVal text As String)
            If target.Text <> text Then target.Text = text
        End Sub
        ''' <summary>
        ''' Same compare-before-assign rule as SetLabelText, for a measure control's value text.
        ''' </summary>
        Private Sub SetMeasureValueText(ByVal target As Controllo_tipo_misura, ByVal text As String)
            If target.MyValueText <> text Then
                target.MyValueText = text
            End If
        End Sub
        ''' <summary>
        ''' Same compare-before-assign rule, for a potentiometer control's value text.
        ''' </summary>
        Private Sub SetPotentiometerValueText(ByVal target As Controllo_tipo_potenziometro, ByVal text As String)
            If target.MyValueText <> text Then
                target.MyValueText = text
            End If
        End Sub

        ''' <summary>
        ''' Zeroes the scratch alignment fields of every cached control on this form.
        ''' ArrangeControls relies on a column of 0 meaning "not yet assigned" and an unselected
        ''' control having zero bounds.
        ''' </summary>
        Private Sub ResetAlignmentValues()
            'Reset dei valori
            For Each cachedControl As CtrlWinClass In MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values
                cachedControl.tmp_alignment_x1 = 0
                cachedControl.tmp_alignment_y1 = 0
                cachedControl.tmp_alignment_x2 = 0
                cachedControl.tmp_alignment_y2 = 0
                cachedControl.tmp_alignment_column = 0
                cachedControl.tmp_alignment_row = 0
            Next
        End Sub
        ''' <summary>
        ''' Re-lays out each selected control that exists on the form with its three text widths
        ''' zeroed. The undo state is pushed before the change and the redo state after, and the
        ''' control is hidden during layout.
        ''' </summary>
        Private Sub ResetSelectedControls()
            Dim found As Boolean
            For Each cachedControl As CtrlWinClass In MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values
                If cachedControl.Selected Then
                    Dim targetControl As New System.Windows.Forms.Control
                    Me.TryGetControl(cachedControl.MyKeyInCollection, found, targetControl)
                    If found Then

                        targetControl.Visible = False
                        Me.PushUndoState(cachedControl)
                        cachedControl.LarghezzaTesto1 = 0
                        cachedControl.LarghezzaTesto2 = 0
                        cachedControl.LarghezzaTestoV = 0
                        Me.LayoutDisplayControl(False, cachedControl, -1, False, True, True)
                        Me.PushRedoState(cachedControl)

                        targetControl.Visible = True
                    End If
                End If
            Next

            ' Clears the pending items, refreshes the selection and marks the form as modified,
            ' even when no control was selected.
            Me.PendingItems.Clear()
            Me.RefreshSelection(3, False)
            Modified = True
        End Sub
        ''' <summary>
        ''' Places the selected controls into columns by horizontal overlap and stacks each column
        ''' from the top of the work area. Each column then starts to the right of the widest member
        ''' of the previous one.
        ''' </summary>
        Private Sub ArrangeControls()

            ResetAlignmentValues()

            ' Only selected controls get their bounds copied into the scratch fields.
            For Each cachedControl As CtrlWinClass In MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values
                If cachedControl.Selected Then
                    With Me.GetControlBounds(cachedControl)
                        cachedControl.tmp_alignment_x1 = .Left
                        cachedControl.tmp_alignment_y1 = .Top
                        cachedControl.tmp_alignment_x2 = .Right
                        cachedControl.tmp_alignment_y2 = .Bottom
                    End With

                End If
            Next

            Dim allControls(-1) As CtrlWinClass
            ' The Index values from BuildSortedPositions refer to this list, so it must keep the
            ' cache's order.
            ReDim Preserve allControls(MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values.Count - 1)
            MelriZaCommonModule.ControlCache(CInt(Me.FormIndex)).Values.CopyTo(allControls, 0)
            Dim controlList As New List(Of CtrlWinClass)
            controlList = allControls.ToList

            Dim horizontalOrder(-1) As PositionAndSize
            ' A result of -1 from either sort aborts the arrangement, clearing the scratch fields
            ' first.
            If Me.BuildSortedPositions(True, False, True, horizontalOrder, controlList) = -1 Then
                ResetAlignmentValues()
                Exit Sub
            End If

            Dim verticalOrder(-1) As PositionAndSize
            If Me.BuildSortedPositions(False, True, True, verticalOrder, controlList) = -1 Then
                ResetAlignmentValues()
                Exit Sub
            End If

            Dim arrangedControls As New List(Of CtrlWinClass)
            Dim columnCount As Integer
            ' Walking left to right, each control still without a column starts a new one,
            ' numbered from 1.
            For horizontalIndex As Integer = 0 To UBound(horizontalOrder)
                Dim columnHead As CtrlWinClass = controlList(horizontalOrder(horizontalIndex).Index)
                If columnHead.tmp_alignment_column = 0 Then
                    columnCount += 1
                    columnHead.tmp_alignment_column = columnCount


                    Dim columnMembers As New List(Of CtrlWinClass) From {
                    columnHead
                }

                    ' Candidates are taken top to bottom and joined only when they overlap the
                    ' column's most recently added member by more than 50 percent, so a column
                    ' grows as a chain.
                    For verticalIndex As Integer = 0 To UBound(verticalOrder)
                        Dim candidate As CtrlWinClass = controlList(verticalOrder(verticalIndex).Index)

                        If candidate.tmp_alignment_column = 0 Then
                            Dim overlap As Double = Me.CalculateOverlapPercent(columnMembers.Item(columnMembers.Count - 1), candidate)
                            If overlap > 50 Then
                                candidate.tmp_alignment_column = columnCount
                                columnMembers.Add(candidate)
                            End If
                        End If
                    Next

                    ' Members are re-sorted vertically so the row numbers, and the order in
                    ' arrangedControls, run from top to bottom.
                    Dim columnOrder(-1) As PositionAndSize
                    Me.BuildSortedPositions(False, True, True, columnOrder, columnMembers)

                    For rowIndex As Integer = 0 To UBound(columnOrder)
                        Dim member As CtrlWinClass = columnMembers.Item(columnOrder(rowIndex).Index)
                        member.tmp_alignment_row = rowIndex + 1
                        arrangedControls.Add(member)
                    Next


                End If
            Next

            Dim startX, startY, endX, endY As Integer
            Me.GetWorkArea(startX, startY, endX, endY)

            Dim currentX As Integer = startX
            Dim currentY As Integer = startY

            ' Handles columns 1, 2, 3 and so on until a number has no members; 10000 is only an
            ' upper limit on the loop.
            For column As Integer = 1 To 10000
                Dim maxWidth As Integer = 0
                Dim columnFound As Boolean = False
                For Each arranged As CtrlWinClass In arrangedControls
                    If arranged.tmp_alignment_column = column Then
                        Dim targetControl As New System.Windows.Forms.Control

                        Dim found As Boolean
                        Me.TryGetControl(arranged.MyKeyInCollection, found, targetControl)
                        If found Then
                            Me.PushUndoState(arranged)
                            targetControl.Visible = False

                            ' Positions are stored as the current coordinates times the grid step.
                            arranged.posx = currentX * AppContext.AppContext.GridStep
                            arranged.posy = currentY * AppContext.AppContext.GridStep

                            Me.LayoutDisplayControl(False, arranged, CalibrationTools.FlagBits, False, True, True)
                            targetControl.Visible = True
                            Me.PushRedoState(arranged)
                        End If

                        ' Moves down by the control's height and then snaps. When the snap falls
                        ' below the value, 8 is added, so the result never moves back up. For
                        ' example, if 11 snaps to 8 the result is 16, and if 13 snaps to 16 it
                        ' stays 16.
                        currentY = currentY + (arranged.tmp_alignment_y2 - arranged.tmp_alignment_y1)

                        If Not (CalibrationTools.SnapToNearestEightValue(currentY) < currentY) Then
                            currentY = CalibrationTools.SnapToNearestEightValue(currentY)
                        Else
                            currentY = CalibrationTools.SnapToNearestEightValue(currentY) + 8
                        End If


                        If arranged.tmp_alignment_x2 - arranged.tmp_alignment_x1 > maxWidth Then
                            maxWidth = arranged.tmp_alignment_x2 - arranged.tmp_alignment_x1
                        End If
                        columnFound = True
                    End If
                Next

                If columnFound = False Then Exit For

                ' The next column starts after the widest member, with the same snap that never
                ' moves left, and Y goes back to the snapped top.
                currentX = currentX + maxWidth
                If Not (CalibrationTools.SnapToNearestEightMultiple(currentX) < currentX) Then
                    currentX = CalibrationTools.SnapToNearestEightMultiple(currentX)
                Else
                    currentX = CalibrationTools.SnapToNearestEightMultiple(currentX) + 8
                End If

                currentY = startY

                If Not (CalibrationTools.SnapToNearestEightValue(currentY) < currentY) Then
                    currentY = CalibrationTools.SnapToNearestEightValue(currentY)
                Else
                    currentY = CalibrationTools.SnapToNearestEightValue(currentY) + 8
                End If

            Next

            Me.PendingItems.Clear()
            Me.RefreshSelection(3, False)
            Modified = True

            ' The scratch fields are cleared again so later calls start from zero.
            ResetAlignmentValues()
        End Sub

        ''' <summary>
        ''' Measures how much two controls' horizontal spans overlap, as a percent. Each of the four
        ''' cases covers one edge of a span lying inside the other span. The largest percent is
        ''' returned, and 0 means no overlap.
        ''' </summary>
        Private Function CalculateOverlapPercent(ByVal first As CtrlWinClass, ByVal second As CtrlWinClass) As Double
            ' Identical left and right edges count as a full 100.
            If first.tmp_alignment_x1 = second.tmp_alignment_x1 And first.tmp_alignment_x2 = second.tmp_alignment_x2 Then
                Return 100
            End If

            Dim overlaps(3) As Double

            ' For example, if first spans 0–100 and second spans 50–150, this case gives
            ' (100−50)/(150−50)×100 = 50. The fourth case gives (100−50)/(100−0)×100 = 50, so the
            ' result is 50, which is not over the 50 that ArrangeControls needs.
            If DialogService.MessageBoxHelper.IsBetween(first.tmp_alignment_x1, second.tmp_alignment_x1, first.tmp_alignment_x2) Then
                overlaps(0) = ((first.tmp_alignment_x2 - second.tmp_alignment_x1) / (second.tmp_alignment_x2 - second.tmp_alignment_x1)) * 100
            End If
            If DialogService.MessageBoxHelper.IsBetween(first.tmp_alignment_x1, second.tmp_alignment_x2, first.tmp_alignment_x2) Then
                overlaps(1) = ((second.tmp_alignment_x2 - first.tmp_alignment_x1) / (second.tmp_alignment_x2 - second.tmp_alignment_x1)) * 100
            End If
            If DialogService.MessageBoxHelper.IsBetween(second.tmp_alignment_x1, first.tmp_alignment_x1, second.tmp_alignment_x2) Then
                overlaps(2) = ((second.tmp_alignment_x2 - first.tmp_alignment_x1) / (first.tmp_alignment_x2 - first.tmp_alignment_x1)) * 100
            End If
            If DialogService.MessageBoxHelper.IsBetween(second.tmp_alignment_x1, first.tmp_alignment_x2, second.tmp_alignment_x2) Then
                overlaps(3) = ((first.tmp_alignment_x2 - second.tmp_alignment_x1) / (first.tmp_alignment_x2 - first.tmp_alignment_x1)) * 100
            End If

            Dim maxOverlap As Double
            maxOverlap = 0
            For y As Integer = 0 To 3
                If overlaps(y) > maxOverlap Then
                    maxOverlap = overlaps(y)
                End If
            Next

            Return maxOverlap
        End Function

        ''' <summary>
        ''' Switches the form's edit mode on or off; this has no effect in strip-chart mode. Turning
        ''' it on requires refreshed edit permission, a form that is not frozen and no enabled
        ''' writers, while turning it off has no conditions.
        ''' </summary>
        Public Sub ToggleEditMode()
            If MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Sottomodalita_comunicazione = DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
                Exit Sub
            End If
            If Not MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Modifica_Abilitata Then
                AccessControl.EditPermissions.UpdatePermissions(False)
                If Not AccessControl.EditPermissions.CanEdit Then Exit Sub
                If MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Frozen Then Exit Sub
                If Me.HasEnabledWriters() Then Exit Sub
            End If

            MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Modifica_Abilitata = Not MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Modifica_Abilitata
            ' The dot grid follows the edit flag, and the background is redrawn to show it.
            MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Flag_disegna_puntini = MelriZaCommonModule.FormStates(CInt(Me.FormIndex)).Modifica_Abilitata
            Me.UpdateBackground()
        End Sub


    End Class
End Namespace
