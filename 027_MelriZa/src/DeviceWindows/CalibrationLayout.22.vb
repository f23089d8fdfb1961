' Handles the calibration-window side of the layout editor: converting and writing calibration
' values and bit masks to the device, auto-aligning selected controls into columns, toggling edit
' mode and switching the main device from a status label. The alignment path works through
' per-item temporary fields: AutoAlignItems stores bounds in the tmp_alignment_* fields,
' ComputeOverlapPercent reads them to group items into columns, and ResetAlignmentValues clears
' them before and after each run. Device writes and the device switch stop polling and reading
' before touching the communication object, then turn polling back on.
Imports CalneZa
Imports TalvaLor, DorroLio
Imports MelriZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

	''' <summary>
	''' Marker shown behind the other controls; SetBottomMarkerVisible sends it to the back each
	''' time it becomes visible.
	''' </summary>
	Private _backgroundBox As MyPictureBox

	''' <summary>
	''' Scales a display value back with the item's two gain/offset pairs and returns the raw bytes
	''' as a hex string. Only sizes 4 (Single) and 8 (Double) are handled; any other size sets
	''' failed and returns "0". When DbMisBasePuro_get is empty, the result is "" with failed still
	''' False.
	''' </summary>
	Private Function FormatVariableValue(ByVal item As CtrlWinClass, ByVal value As Double, ByRef failed As Boolean) As String
		failed = False
		Select Case item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)
			Case 4
				Dim scaled As Single = CType(value, Single)
				scaled = EvneZa.IngToIng_Scaled_to_Orig_X_Single(scaled, item.CustomG1, item.CustomO1, item.CustomG2, item.CustomO2, False)
				Dim valueBytes() As Byte = BitConverter.GetBytes(scaled)
				' VB sizes the array by its upper bound, so it holds size+1 bytes. Index 0 stays
				' unused because the copy below starts at 1 for the one-based hex conversion.
				Dim buffer(item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)) As Byte
				' Copies exactly size bytes, which matches the length BitConverter produces for
				' the type chosen by this case.
				Array.Copy(valueBytes, 0, buffer, 1, item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable))
				Dim result As String = ""
				If item.DbMisBasePuro_get <> "" Then
					result = StringModule.FromOneBasedByteArrayToHexString(item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), True, buffer)
				End If
				Return result
			Case 8
				Dim scaled As Double = CType(value, Double)
				scaled = EvneZa.IngToIng_Scaled_to_Orig_X_Double(scaled, item.CustomG1, item.CustomO1, item.CustomG2, item.CustomO2, False)
				Dim valueBytes() As Byte = BitConverter.GetBytes(scaled)
				Dim buffer(item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable)) As Byte
				Array.Copy(valueBytes, 0, buffer, 1, item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable))
				Dim result As String = ""
				If item.DbMisBasePuro_get <> "" Then
					result = StringModule.FromOneBasedByteArrayToHexString(item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), True, buffer)
				End If
				Return result
			Case Else
				failed = True
				Return "0"
		End Select
	End Function

	''' <summary>
	''' Reverses the order of two-character pairs, e.g. "A1B2C3" becomes "C3B2A1". A trailing odd
	''' character is dropped, and an empty string returns "".
	''' </summary>
	Private Function ReverseHexBytes(ByVal hex As String) As String
		Dim result As String = ""
		For i As Integer = 0 To hex.Length - 2 Step 2
			result = hex.Substring(i, 2) & result
		Next i
		Return result
	End Function
	''' <summary>
	''' Reads the item's current value as a mask, sets or clears each listed bit, and writes the
	''' mask back to the device. Polling is switched off for the whole operation. Every exit passes
	''' through Finish, which restores the earlier polling state.
	''' </summary>
	Private Sub ApplyBitMask(ByVal item As CtrlWinClass, ByVal bitList As String, ByVal operation As BitOperation)
		Dim wasPolling As Boolean = AppContext2.AppContext.PollingEnabled
		AppContext2.AppContext.PollingEnabled = False
		AddressResolver.AddressResolver.StopReading()
		Dim readOnlyAddress As ULong
		' Outside calibration mode readOnlyAddress stays 0 when it is passed to ResolveAddress
		' below.
		If AppContext.AppState.WindowStates(item.windowindex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
			' In calibration mode a read-only window is left without any write.
			If AppContext.AppState.WindowStates(item.windowindex).Base.ReadOnlyFlag = True Then
				GoTo Finish
			End If
			readOnlyAddress = AddressResolver.AddressResolver.ResolveCalibrationAddress(AppContext2.AppContext.CurrentProject, item).ReadOnlyAddressValue
		End If
		Dim mask As UInt32 = StringModule.ValEsa("0x" & item.DatoHex_Originale)

		Try
			' bitList is comma separated, e.g. "0,3,7". CByte throws on an entry that is not a
			' number in 0..255, and the Catch then shows message 160 and writes nothing.
			Dim bits() As String = Split(bitList, ",")
			For index As Integer = 0 To bits.Length - 1
				If operation = BitOperation.SetBits Then
					MathModule.Setta_Bit_on(mask, CByte(bits(index)))
				Else
					MathModule.Setta_Bit_off(mask, CByte(bits(index)))
				End If
			Next
		Catch ex As Exception
			CommonModuleAC.SuperDebugPrint(ex.Message)
			MessageDispatcher.CommunicationModes.ShowMessage(AppContext2.AppContext.GetText("MsgBox", "MSG" & Format(160, "#0"), New String() {bitList}))
			GoTo Finish
		End Try
		' Write enable and disable are bracketed around the write for every item except
		' "_PPCI_244_".
		If item.DbMisBasePuro_get <> "_PPCI_244_" Then
			AppContext2.AppContext.Devices(0).ECTCommObj.SCO_EnWren()
		End If
		Dim address As New AddressS
		address = AddressResolver.AddressResolver.ResolveAddress(item, readOnlyAddress).Clone
		If address.IsOK Then
			Dim lsbFirst As Boolean
			' Conversion types 512 and 768 always write MSB first. Every other type takes the byte
			' order configured for the item's device entry.
			Select Case item.CustomConversionANDType
				Case 512
					lsbFirst = False
				Case 768
					lsbFirst = False
				Case Else
					lsbFirst = AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(item.DbMisBasePuro_get).LSBMSB
			End Select
			AppContext2.AppContext.Devices(0).ECTCommObj.WriteCAN_numero_versioni(item.DbMisBasePuro_get, address.ReadOnlyAddressValue, CType(mask, UInt64), item.VarAddressAndSize.VarSource.CustomSize(AppContext.AppState.MainVariable), lsbFirst)
			Threading.Thread.Sleep(10)
		End If
		If item.DbMisBasePuro_get <> "_PPCI_244_" Then
			AppContext2.AppContext.Devices(0).ECTCommObj.SCO_DisWren()
		End If
		' Only the control in this window with the same collection key is reset, so its next
		' continuous read fetches the newly written value.
		For Each ctrl As CtrlWinClass In AppContext.AppState.WindowControls
			If ctrl.windowindex = WindowIndex Then
				If ctrl.MyKeyInCollection = item.MyKeyInCollection Then
					ctrl.SettaLetturaContinua()
					ctrl.RisultatoUltimaLettura = False
					Exit For
				End If
			End If
		Next
Finish:
		AppContext2.AppContext.PollingEnabled = wasPolling
	End Sub

	''' <summary>
	''' The item argument is ignored; the single highlight box is simply hidden.
	''' </summary>
	Public Sub HideHighlight(ByVal item As TalvaLor.CtrlWinClass)
		Me.HighlightBox.Visible = False
	End Sub

	Public Sub HandleItemUpdate(ByVal item As CtrlWinClass)
	End Sub
	''' <summary>
	''' Assigns only when the text differs, so an unchanged value causes no property change.
	''' </summary>
	Private Sub SetLabelText(ByVal target As Label, ByVal text As String)
		If target.Text <> text Then
			target.Text = text
		End If
	End Sub
	Private Sub SetMeasureValueText(ByVal target As Controllo_tipo_misura, ByVal text As String)
		If target.MyValueText <> text Then
			target.MyValueText = text
		End If
	End Sub
	Private Sub SetPotentiometerValueText(ByVal target As Controllo_tipo_potenziometro, ByVal text As String)
		If target.MyValueText <> text Then
			target.MyValueText = text
		End If
	End Sub
	''' <summary>
	''' Clears the temporary alignment bounds, column and row of every item in this window.
	''' AutoAlignItems relies on zero meaning "not yet assigned to a column".
	''' </summary>
	Private Sub ResetAlignmentValues()
		For i As Integer = 1 To AppContext.AppState.WindowControls.Count
			Dim item As CtrlWinClass = AppContext.AppState.WindowControls.Item(i)
			If item.windowindex = WindowIndex Then
				item.tmp_alignment_x1 = 0
				item.tmp_alignment_y1 = 0
				item.tmp_alignment_x2 = 0
				item.tmp_alignment_y2 = 0
				item.tmp_alignment_column = 0
				item.tmp_alignment_row = 0
			End If
		Next
	End Sub
	''' <summary>
	''' Re-arranges each selected item with zeroed text widths. Undo is recorded before the widths
	''' are cleared and redo after ArrangeControl, so one undo step spans the whole change.
	''' </summary>
	Private Sub RefreshSelectedItems()
		For index As Integer = 1 To AppContext.AppState.WindowControls.Count
			Dim item As CtrlWinClass = AppContext.AppState.WindowControls.Item(index)
			If item.windowindex = WindowIndex Then
				If item.Selected Then
					Dim itemControl As New System.Windows.Forms.Control
					Dim found As Boolean
					TryGetControl(item.MyKeyInCollection, found, itemControl)
					If found Then
						itemControl.Visible = False
						RecordUndo(item)
						item.LarghezzaTesto1 = 0
						item.LarghezzaTesto2 = 0
						item.LarghezzaTestoV = 0
						ArrangeControl(False, item, -1, False, True, True)
						RecordRedo(item)
						itemControl.Visible = True
					End If
				End If
			End If
		Next
		PendingUpdates.Clear()
		RebuildSelection(3, False)
		AppContext.AppState.WindowStates(WindowIndex).StatoDatiModificati = True
	End Sub
	''' <summary>
	''' Groups selected items into columns by horizontal overlap, orders each column top to bottom,
	''' then stacks the columns left to right from the selection's top-left corner. It stops without
	''' moving anything if either sorted position list comes back as -1.
	''' </summary>
	Private Sub AutoAlignItems()
		ResetAlignmentValues()
		Dim allControls As Microsoft.VisualBasic.Collection
		For index As Integer = 1 To AppContext.AppState.WindowControls.Count
			Dim item As CtrlWinClass = AppContext.AppState.WindowControls.Item(index)
			If item.windowindex = WindowIndex Then
				If item.Selected Then
					Dim bounds As ControlRect
					bounds = GetControlBounds(item)
					item.tmp_alignment_x1 = bounds.Left2
					item.tmp_alignment_y1 = bounds.Top2
					item.tmp_alignment_x2 = bounds.Right2
					item.tmp_alignment_y2 = bounds.Bottom2
				End If
			End If
		Next
		allControls = New Collection
		allControls = AppContext.AppState.WindowControls
		Dim ElementiOrizontali(-1) As PositionAndSize
		If CollectSortedPositions(True, False, True, ElementiOrizontali, allControls) = -1 Then
			ResetAlignmentValues()
			Exit Sub
		End If

		Dim ElementiVerticali(-1) As PositionAndSize
		If CollectSortedPositions(False, True, True, ElementiVerticali, allControls) = -1 Then
			ResetAlignmentValues()
			Exit Sub
		End If

		Dim allineamenti_colonna_ordinati As New Collection

		Dim columnNumber As Integer = 0
		' Walks items left to right. The first item without a column starts a new one, then
		' unassigned items in top-to-bottom order join it when they overlap the last item added to
		' that column by more than 50%. This chains items that drift sideways down the column.
		For i As Integer = 0 To UBound(ElementiOrizontali)
			Dim item As CtrlWinClass = AppContext.AppState.WindowControls(ElementiOrizontali(i).Index)
			If item.tmp_alignment_column = 0 Then
				columnNumber = columnNumber + 1
				item.tmp_alignment_column = columnNumber
				Dim columnItems As New Collection
				columnItems.Add(item)
				For j As Integer = 0 To UBound(ElementiVerticali)
					Dim candidate As CtrlWinClass = AppContext.AppState.WindowControls(ElementiVerticali(j).Index)
					If candidate.tmp_alignment_column = 0 Then
						If ComputeOverlapPercent(columnItems(columnItems.Count), candidate) > 50 Then
							candidate.tmp_alignment_column = columnNumber
							columnItems.Add(candidate)
						End If
					End If
				Next

				Dim sortedRows(-1) As PositionAndSize
				' Indexes in sortedRows refer to positions in columnItems, not in WindowControls.
				CollectSortedPositions(False, True, True, sortedRows, columnItems)

				' Rows are numbered from 1. Items are appended per column in row order, which
				' fixes the placement order below.
				For row As Integer = 0 To UBound(sortedRows)
					Dim rowItem As CtrlWinClass = columnItems(sortedRows(row).Index)
					rowItem.tmp_alignment_row = row + 1
					allineamenti_colonna_ordinati.Add(rowItem)
				Next
			End If
		Next

		Dim selectionLeft, selectionTop, selectionRight, selectionBottom As Integer
		GetSelectionBounds(selectionLeft, selectionTop, selectionRight, selectionBottom)

		Dim currentX, currentY As Integer
		currentX = selectionLeft
		currentY = selectionTop

		' 10000 only caps the loop; it ends at the first column number with no items.
		For column As Integer = 1 To 10000

			Dim iniziaColonnaNA As Integer = 0
			Dim almenoUno As Boolean = False
			For Each item As CtrlWinClass In allineamenti_colonna_ordinati
				If item.tmp_alignment_column = column Then
					Dim itemControl As New Control
					Dim found As Boolean
					TryGetControl(item.MyKeyInCollection, found, itemControl)
					If found Then
						RecordUndo(item)
						itemControl.Visible = False
						' Layout runs in unscaled units, and the DPI factors are applied only when
						' storing the position.
						item.posx = currentX * AppContext2.AppContext.DpiScaleX
						item.posy = currentY * AppContext2.AppContext.DpiScale
						ArrangeControl(False, item, Common.WindowManager.DefaultArrangeMode, False, True, True)
						itemControl.Visible = True
						RecordRedo(item)
					End If
					' Advances Y by the item's height, then moves to the snapped coordinate if it
					' is at or past the current Y, or otherwise 8 past the snapped coordinate. For
					' example, Y=100 plus height 30 gives 130; if SnapY(130) returned 128, Y
					' becomes 136.
					currentY = currentY + (item.tmp_alignment_y2 - item.tmp_alignment_y1)
					If currentY <= Common.WindowManager.SnapY(currentY) Then
						currentY = Common.WindowManager.SnapY(currentY)
					Else
						currentY = Common.WindowManager.SnapY(currentY) + 8
					End If
					If item.tmp_alignment_x2 - item.tmp_alignment_x1 > iniziaColonnaNA Then
						iniziaColonnaNA = item.tmp_alignment_x2 - item.tmp_alignment_x1
					End If
					almenoUno = True
				End If
			Next

			If almenoUno = False Then
				Exit For
			End If

			' The next column starts after the widest item of this one. With widths 50 and 70 it
			' moves right by 70 before snapping, and Y returns to the snapped top of the
			' selection.
			currentX = currentX + iniziaColonnaNA
			If currentX <= Common.WindowManager.SnapX(currentX) Then
				currentX = Common.WindowManager.SnapX(currentX)
			Else
				currentX = Common.WindowManager.SnapX(currentX) + 8
			End If
			currentY = selectionTop
			If currentY <= Common.WindowManager.SnapY(currentY) Then
				currentY = Common.WindowManager.SnapY(currentY)
			Else
				currentY = Common.WindowManager.SnapY(currentY) + 8
			End If
		Next

		PendingUpdates.Clear()
		RebuildSelection(3, False)
		AppContext.AppState.WindowStates(WindowIndex).StatoDatiModificati = True

		ResetAlignmentValues()
	End Sub
	''' <summary>
	''' Returns the larger horizontal overlap of the two items as a percentage, or 0 when none of
	''' the IsBetween tests pass. Identical left and right edges give 100 at once. The first two
	''' cases measure overlap against the candidate's width, and the last two against the
	''' reference's width.
	''' </summary>
	Private Function ComputeOverlapPercent(ByVal reference As CtrlWinClass, ByVal candidate As CtrlWinClass) As Double
		If reference.tmp_alignment_x1 = candidate.tmp_alignment_x1 And reference.tmp_alignment_x2 = candidate.tmp_alignment_x2 Then
			Return 100
		End If

		Dim percentages(3) As Double

		' Example: reference 0–100 and candidate 60–160 give (100-60)/(160-60)*100 = 40 here and
		' 40 against the reference width, so the result is 40, too little to share a column.
		If MessageServices.MessageBoxService.IsBetween(reference.tmp_alignment_x1, candidate.tmp_alignment_x1, reference.tmp_alignment_x2) Then
			percentages(0) = ((reference.tmp_alignment_x2 - candidate.tmp_alignment_x1) / (candidate.tmp_alignment_x2 - candidate.tmp_alignment_x1)) * 100
		End If
		If MessageServices.MessageBoxService.IsBetween(reference.tmp_alignment_x1, candidate.tmp_alignment_x2, reference.tmp_alignment_x2) Then
			percentages(1) = ((candidate.tmp_alignment_x2 - reference.tmp_alignment_x1) / (candidate.tmp_alignment_x2 - candidate.tmp_alignment_x1)) * 100
		End If
		If MessageServices.MessageBoxService.IsBetween(candidate.tmp_alignment_x1, reference.tmp_alignment_x1, candidate.tmp_alignment_x2) Then
			percentages(2) = ((candidate.tmp_alignment_x2 - reference.tmp_alignment_x1) / (reference.tmp_alignment_x2 - reference.tmp_alignment_x1)) * 100
		End If
		If MessageServices.MessageBoxService.IsBetween(candidate.tmp_alignment_x1, reference.tmp_alignment_x2, candidate.tmp_alignment_x2) Then
			percentages(3) = ((reference.tmp_alignment_x2 - candidate.tmp_alignment_x1) / (reference.tmp_alignment_x2 - reference.tmp_alignment_x1)) * 100
		End If

		Dim maximum As Double = 0
		For index As Integer = 0 To 3
			If percentages(index) > maximum Then
				maximum = percentages(index)
			End If
		Next

		Return maximum
	End Function
	''' <summary>
	''' Strip-chart windows never toggle. Turning editing on requires edit permission after a
	''' refresh, and a window that is neither Frozen nor has EditFreedomFlag set; turning it off has
	''' no checks.
	''' </summary>
	Public Sub ToggleEditMode()
		If AppContext.AppState.WindowStates(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART Then
			Exit Sub
		End If
		If AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata = False Then
			AppContext2.AppContext.RefreshPermissions()
			If Permissions.EditPermissions.CanEdit = False Then
				Exit Sub
			End If
			If AppContext.AppState.WindowStates(WindowIndex).Frozen = True Then
				Exit Sub
			End If
			If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = True Then
				Exit Sub
			End If
		End If
		AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata = Not (AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata)
		' The dot grid is drawn exactly when editing is on, and UpdateBackground repaints it.
		AppContext.AppState.WindowStates(WindowIndex).Flag_disegna_puntini = AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata
		UpdateBackground()
	End Sub

	''' <summary>
	''' The label's Tag names the device. Only ElfOriented devices with a non-empty tooltip proceed.
	''' Updates, gauges, the refresh timer and reading are stopped during the dialogs and rescan.
	''' Afterwards they are all switched on again regardless of their earlier state, on every answer
	''' path.
	''' </summary>
	Public Sub OnDeviceLabelClick(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim statusLabel As ToolStripStatusLabel = CType(sender, ToolStripStatusLabel)
		Dim deviceName As String = CStr(statusLabel.Tag)
		If AppContext2.AppContext.Devices(0).ECTCommObj.DevIDVAR(deviceName).ElfOriented = False Then
			Exit Sub
		End If

		Dim newApp As Boolean = False
		If statusLabel.ToolTipText <> "" Then
			Screen.Cursor = Cursors.WaitCursor

			AppContext2.AppContext.RefreshTimer.Enabled = False
			Gauges.GaugeSettings.UpdatesEnabled = False
			AppContext2.AppContext.PollingEnabled = False

			AddressResolver.AddressResolver.StopReading()

			Dim answer As MsgBoxResult = MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.AppTitle, AppContext2.AppContext.Configuration, AppContext.AppState.MessageContext, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 300, New String() {statusLabel.ToolTipText})
			If answer = MsgBoxResult.Yes Then

				Dim deviceDescription As String = ""
				Dim deviceIndex As Integer = 0
				Dim Ris As Boolean = False
				' The scan runs only if the client lock returns 1, and the lock is released right
				' after the scan. A failed lock shows message 304.
				If AppContext2.AppContext.Devices(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then
					Ris = AppContext2.AppContext.DeviceScanner.ScanForDevices2(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.Configuration, AppContext2.AppContext.Devices(0).ECTCommObj, AppContext2.AppContext.DeviceManager, CalibrationWriter.DelayHelper.GetTimeout(), deviceName, deviceDescription, deviceIndex, newApp)

					AppContext2.AppContext.Devices(0).ECTCommObj.SCO_Client_UnLockForMe()
					If Ris = False Then
						MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.AppTitle, AppContext2.AppContext.Configuration, AppContext.AppState.MessageContext, MsgBoxStyle.Exclamation, 301, Nothing)
					Else
						Dim confirm As MsgBoxResult
						' newApp, set by the scan, chooses between confirmation messages 302 and
						' 303.
						If newApp = True Then
							confirm = MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.AppTitle, AppContext2.AppContext.Configuration, AppContext.AppState.MessageContext, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 302, New String() {deviceDescription})
						Else
							confirm = MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.AppTitle, AppContext2.AppContext.Configuration, AppContext.AppState.MessageContext, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, 303, New String() {deviceDescription})
						End If
						If confirm = MsgBoxResult.Yes Then
							' A reset request is raised only if the user confirms and
							' ResetMainDevice succeeds.
							If AppContext2.AppContext.DeviceManager.ResetMainDevice(AppContext2.AppContext.MainDeviceId, deviceIndex) Then
								EvneZa.Reset_Main_Device_Request(3)
							End If
						End If
					End If
				Else
					MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.CurrentProject, AppContext2.AppContext.AppTitle, AppContext2.AppContext.Configuration, AppContext.AppState.MessageContext, MsgBoxStyle.Exclamation, 304, Nothing)
				End If
			End If
			AppContext2.AppContext.PollingEnabled = True
			Gauges.GaugeSettings.UpdatesEnabled = True
			AppContext2.AppContext.RefreshTimer.Enabled = True
			Screen.Cursor = Cursors.Default
		End If
	End Sub

	Private Sub OnLeftClickAction(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			ShowSelectionBox()
		End If
	End Sub

	Private Sub OnDeleteMouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		If e.Button = MouseButtons.Left Then
			HandlePopupCommand("WINEDITOR_POPUP_DELETE")
		End If
	End Sub

	''' <summary>
	''' Changes visibility only when it differs, bringing the marker to the front whenever it is
	''' shown.
	''' </summary>
	Public Sub SetTopMarkerVisible(ByVal visible As Boolean)
		If _selectionBox.Visible <> visible Then
			_selectionBox.Visible = visible
			If visible Then
				_selectionBox.BringToFront()
			End If
		End If
	End Sub

	Public Sub SetBottomMarkerVisible(ByVal visible As Boolean)
		If _backgroundBox.Visible <> visible Then
			_backgroundBox.Visible = visible
			If visible Then
				_backgroundBox.SendToBack()
			End If
		End If
	End Sub
End Class
End Namespace
