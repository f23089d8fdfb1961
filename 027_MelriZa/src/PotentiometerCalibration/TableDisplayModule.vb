Imports CalneZa
Imports TalvaLor, DorroLio
Imports RemotableInterfaceLib
Imports MelriZa
Imports AppConfig
Imports AppData
Imports Messaging
Imports Dialogs
Imports Features
Imports App.DeviceWorkspace

Namespace PotentiometerCalibration
	Friend Module TableDisplayModule

		Public DefaultIndex As Integer = 1
		Public ActiveCount As Integer

		''' <summary>
		''' Queue of write records for one CommitPendingCalibrations run. That run clears it at its
		''' start, StageCalibrationChange appends one entry per successfully written cell, and the
		''' run sends every entry with code 1300 after write-enable has been turned off.
		''' </summary>
		Private pendingWrites As New List(Of PendingCalibrationWrite)


		''' <summary>
		''' Pairs the control's calibration record, with the changed memory area start and size
		''' filled in, and the per-byte before/after list gathered by WriteAndVerifyBytes, so both
		''' travel together when the queue is sent.
		''' </summary>
		Public Structure PendingCalibrationWrite
			Dim Calibration As EvneZa.PassaggioDatiEditazioneCalibrazione
			Dim ByteChanges() As EvneZa.ModifiedByteInfo
		End Structure

		Public Structure IndexRange
			Dim Start As Integer
			Dim [End] As Integer
		End Structure


		''' <summary>
		''' One script line: its text and a kind code. ParseQuotedFields keeps reading following
		''' lines into new rows while their Kind is 3.
		''' </summary>
		Public Structure ScriptLine
			Dim Text As String
			Dim Kind As Short
		End Structure


		''' <summary>
		''' Adds a third of b to b, but the added part is never less than 12. Used to size header
		''' and row heights from the font size: for 9 the third is 3, raised to 12, giving 21; for
		''' 45 the third is 15, giving 60.
		''' </summary>
		Public Function ApplyMinimumPadding(b As Single) As Single

			Dim aux As Single

			aux = b / 3
			If aux < 12 Then
				aux = 12
			End If

			ApplyMinimumPadding = b + aux

		End Function

		''' <summary>
		''' Rebuilds the grid from device memory: one column per BreakPoint1 point, one row per
		''' BreakPoint2 point, headers from the axis values and cells from the data block, while the
		''' same raw values go into the displayed matrix. Returns True only when every needed byte
		''' range was downloaded; a failed download jumps to finishGrid, which still sizes columns
		''' and restores visibility, so the grid can be left partly filled. On success the displayed
		''' matrix is copied to the default matrix and SyncLinkedAxes runs.
		''' </summary>
		Public Function FillPotentiometerGrid(windowIndex As Integer, CtrlWin As CtrlWinClass, potArr As Controllo_tipo_potenziometro, grid As DBDataGridView) As Boolean

			FillPotentiometerGrid = False

			Dim vals(2) As Byte
			Dim val1 As UShort
			Dim x, y, z As Integer
			Dim s As String
			Dim n As Double
			Dim d As Double
			Dim min As Double
			Dim max As Double
			Dim range As Double
			Dim StepVal As Double

			Dim SingleValueNByte As Integer
			Dim SingleValueNByte1 As Integer
			Dim SingleValueNByte2 As Integer
			Dim wasVisible As Boolean
			Dim byteIndex As Integer

			Dim OffsetByte As Integer
			Dim tableStart As Integer

			' The grid is hidden while it is rebuilt so the many cell writes do not repaint one by
			' one; finishGrid shows it again only if it was visible before and the application is
			' online.
			wasVisible = grid.Visible

			grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
			grid.ColumnHeadersHeight = CInt(ApplyMinimumPadding(grid.Font.Size))
			grid.Visible = False

			SingleValueNByte = potArr.NByteSingleValue

			OffsetByte = 0

			' A width below 1 is forced to 1. All three widths start equal; SingleValueNByte2 and
			' SingleValueNByte1 change only in the shared-axes branch, where they take the widths
			' of the separate axis records.
			If SingleValueNByte < 1 Then SingleValueNByte = 1
			SingleValueNByte1 = SingleValueNByte
			SingleValueNByte2 = SingleValueNByte

			ApplyHeaderStyle(grid)

			grid.TopLeftHeaderCell.Value = ""
			grid.Rows.Clear()
			grid.Columns.Clear()

			' One column is added before any row exists; the other BreakPoint1_Count - 1 columns
			' follow after the rows, so a count of 0 or 1 still leaves a single column.
			For x = 1 To 1
				grid.Columns.Add(Trim(Str(x)), "")
				grid.Columns(x - 1).SortMode = DataGridViewColumnSortMode.NotSortable
				grid.Columns(x - 1).Width = 30
			Next x

			' Rows exist only for a positive count. LoadBreakPoint2Definition sets the count to 1
			' when the definition has no second axis, which gives a one-row curve.
			If potArr.BreakPoint2_Count > 0 Then

				grid.Rows.Add(potArr.BreakPoint2_Count)

				For y = 0 To grid.Rows.Count - 1
					grid.Rows(y).Height = CInt(ApplyMinimumPadding(grid.Font.Size))
				Next y

			End If

			For x = 2 To potArr.BreakPoint1_Count

				grid.Columns.Add(Trim(Str(x)), "")
				grid.Columns(x - 1).SortMode = DataGridViewColumnSortMode.NotSortable
				grid.Columns(x - 1).Width = 30

			Next x

			' Without a device name the table was never accepted by LoadCalibrationTable. The
			' function returns False with the empty column layout and skips the finishGrid block,
			' so the grid stays hidden.
			If potArr.DeviceName = "" Then Exit Function

			' Both raw matrices are sized by the two counts; index 0 of either dimension holds
			' axis values (row 0 for BreakPoint1, column 0 for BreakPoint2) and cells use 1-based
			' indices.
			potArr.Ridimensiona_vettore_visualizzato(potArr.BreakPoint2_Count, potArr.BreakPoint1_Count)
			potArr.Ridimensiona_vettore_default(potArr.BreakPoint2_Count, potArr.BreakPoint1_Count)
			'''
			''' calibration step values
			'''
			LoadFormulaAndLimits(MainForm.MainWindow, CtrlWin, potArr)

			' Formula and limit scalings were resolved just above, so every RawToEngineering call
			' below uses final gains and offsets. This buffer is indexed by table-relative byte
			' offset; DownloadTableBytes stores each downloaded byte at its relative offset, and
			' TabellaGetByte reads it back from there.
			Dim arraybitefromef(1000000) As Byte

			OffsetByte = 0
			tableStart = 0

			' Three layouts are handled. Non-equispaced without a third axis: axes come from
			' shared-axis records or sit just before the data block. Non-equispaced with a third
			' axis: slice value, BP1 values, BP2 values and matrix follow each other from
			' DataRow_OffsetByte. Equispaced: no axis bytes at all. In every case OffsetByte ends
			' as the distance from DataRow_OffsetByte to the first matrix byte.
			If Not potArr.EquiSpaced Then

				If Not potArr.BreakPoint3_Exists Then

					' With shared axes the BP1 values come from a separate record at
					' BreakPoint1_SA_Offset with its own byte width, and they do not advance
					' OffsetByte because they are not inside this table's block.
					If potArr.SharedAxesBased Then

						tableStart = potArr.BreakPoint1_SA_Offset
						SingleValueNByte2 = potArr.BreakPoint1_SA_NbyteSingleValue

					Else

						tableStart = potArr.DataRow_OffsetByte

					End If

					' Downloads exactly the axis span, inclusive: a start of 100 with 8 points of
					' 2 bytes gives bytes 100 to 115.
					If Not EnsureMemoryRangeLoaded(tableStart, tableStart + potArr.BreakPoint1_Count * SingleValueNByte2 - 1, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid
					'da off a off + count

					For x = 0 To potArr.BreakPoint1_Count - 1

						vals(1) = potArr.TabellaGetByte(tableStart + x * SingleValueNByte2, arraybitefromef)
						' Only widths 1 and 2 are handled; any other width uses the first byte
						' alone. Two-byte values are assembled in the byte order of the table's
						' device.
						If SingleValueNByte2 = 2 Then
							vals(2) = potArr.TabellaGetByte(tableStart + x * SingleValueNByte2 + 1, arraybitefromef)
							val1 = AssembleBytesToLong(vals, SingleValueNByte2, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
						Else
							val1 = vals(1)
						End If

						n = MessageBoxHelper.RawToEngineering(val1, potArr.BreakPoint1_ScalingOrFormula, SingleValueNByte2, potArr.BreakPoint1_Signed)

						' The header shows the engineering value, while the raw value is kept in
						' row 0 of the displayed matrix at column x + 1.
						grid.Columns(x).HeaderText = FORMATTA_VALORE(n, potArr.BreakPoint1_Format)
						potArr.vettore_visualizzato_let(0, x + 1, val1)

					Next x

					' Inline BP1 values sit in front of the data, so their bytes are added to
					' OffsetByte; 8 two-byte points put the next block 16 bytes further on.
					If Not potArr.SharedAxesBased Then

						OffsetByte += potArr.BreakPoint1_Count * SingleValueNByte2

					End If

					' The second axis is read only for more than one row; with a single row the
					' row header stays empty and column 0 of the matrix is not written here.
					If potArr.BreakPoint2_Count > 1 Then

						Dim bp2Start As Integer = 0

						If potArr.SharedAxesBased Then

							bp2Start = potArr.BreakPoint2_SA_Offset
							SingleValueNByte1 = potArr.BreakPoint2_SA_Nbyte

						Else

							' Inline BP2 values follow the BP1 values directly, at
							' DataRow_OffsetByte plus the bytes already counted in OffsetByte.
							bp2Start = potArr.DataRow_OffsetByte + OffsetByte

						End If

						If Not EnsureMemoryRangeLoaded(bp2Start, bp2Start + potArr.BreakPoint2_Count * SingleValueNByte1 - 1, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid
						'da off a off + off1 + count

						For x = 0 To potArr.BreakPoint2_Count - 1

							vals(1) = potArr.TabellaGetByte(bp2Start + x * SingleValueNByte1, arraybitefromef)
							If SingleValueNByte1 = 2 Then
								vals(2) = potArr.TabellaGetByte(bp2Start + x * SingleValueNByte1 + 1, arraybitefromef)
								val1 = AssembleBytesToLong(vals, SingleValueNByte1, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
							Else
								val1 = vals(1)
							End If

							n = MessageBoxHelper.RawToEngineering(val1, potArr.BreakPoint2_ScalingOrFormula, SingleValueNByte1, potArr.BreakPoint2_Signed)

							grid.Rows(x).HeaderCell.Value = FORMATTA_VALORE(n, potArr.BreakPoint2_Format)
							potArr.vettore_visualizzato_let(x + 1, 0, val1)

						Next x

						If Not potArr.SharedAxesBased Then

							OffsetByte += potArr.BreakPoint2_Count * SingleValueNByte1

						End If

					End If

				Else

					' The slice value takes the first SingleValueNByte bytes, so axis reads start
					' after it. With all widths 2, 4 BP1 and 3 BP2 points from offset 0: slice
					' 0..1, BP1 2..9, BP2 10..15, matrix 16..39.
					OffsetByte += (1 * SingleValueNByte)

					Dim bp3Start As Integer = potArr.DataRow_OffsetByte          'valore BP3
					Dim bp3End As Integer = bp3Start + SingleValueNByte - 1
					Dim bp1Start As Integer = bp3End + 1                         'valori BP1
					Dim bp1End As Integer = bp1Start + potArr.BreakPoint1_Count * SingleValueNByte1 - 1
					Dim bp2Start As Integer = bp1End + 1                         'valori BP2
					Dim bp2End As Integer = bp2Start + potArr.BreakPoint2_Count * SingleValueNByte2 - 1
					Dim matrixStart As Integer = bp2End + 1                      'matrice
					Dim matrixEnd As Integer = matrixStart + (potArr.BreakPoint1_Count * potArr.BreakPoint2_Count * SingleValueNByte2) - 1

					' Only the slice and the two axis ranges are downloaded here; the matrix is
					' downloaded after the branches, from DataRow_OffsetByte + OffsetByte.
					If Not EnsureMemoryRangeLoaded(bp3Start, bp3End, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid

					If Not EnsureMemoryRangeLoaded(bp1Start, bp1End, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid

					If Not EnsureMemoryRangeLoaded(bp2Start, bp2End, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid

					vals(1) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte, arraybitefromef)
					If SingleValueNByte = 2 Then
						vals(2) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte + 1, arraybitefromef)
						val1 = AssembleBytesToLong(vals, SingleValueNByte, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
					Else
						val1 = vals(1)
					End If

					' d keeps the slice value in engineering units for the top-left header label
					' built further down.
					d = MessageBoxHelper.RawToEngineering(val1, potArr.BreakPoint3_ScalingOrFormula, SingleValueNByte, potArr.BreakPoint3_Signed)

					' In this layout BP1 uses SingleValueNByte1 and BP2 uses SingleValueNByte2; no
					' shared-axis width applies here, so both equal SingleValueNByte.
					For x = 0 To potArr.BreakPoint1_Count - 1

						vals(1) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte + (x * SingleValueNByte1) + OffsetByte, arraybitefromef)
						If SingleValueNByte1 = 2 Then
							vals(2) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte + (x * SingleValueNByte1) + OffsetByte + 1, arraybitefromef)
							val1 = AssembleBytesToLong(vals, SingleValueNByte1, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
						Else
							val1 = vals(1)
						End If

						n = MessageBoxHelper.RawToEngineering(val1, potArr.BreakPoint1_ScalingOrFormula, SingleValueNByte1, potArr.BreakPoint1_Signed)

						grid.Columns(x).HeaderText = FORMATTA_VALORE(n, potArr.BreakPoint1_Format)
						potArr.vettore_visualizzato_let(0, x + 1, val1)

					Next x

					' After this step OffsetByte covers the slice value and the BP1 values; with
					' the example above it is 2 + 8 = 10.
					OffsetByte += (potArr.BreakPoint1_Count * SingleValueNByte1)

					' BP2 headers are filled only for more than one row; OffsetByte then grows by
					' the BP2 bytes, reaching the matrix start (16 in the example).
					If potArr.BreakPoint2_Count > 1 Then

						For x = 0 To potArr.BreakPoint2_Count - 1

							vals(1) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte + (x * SingleValueNByte2) + OffsetByte, arraybitefromef)
							If SingleValueNByte2 = 2 Then
								vals(2) = potArr.TabellaGetByte(potArr.DataRow_OffsetByte + (x * SingleValueNByte2) + OffsetByte + 1, arraybitefromef)
								val1 = AssembleBytesToLong(vals, SingleValueNByte2, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
							Else
								val1 = vals(1)
							End If

							n = MessageBoxHelper.RawToEngineering(val1, potArr.BreakPoint2_ScalingOrFormula, SingleValueNByte2, potArr.BreakPoint2_Signed)

							grid.Rows(x).HeaderCell.Value = FORMATTA_VALORE(n, potArr.BreakPoint2_Format)
							potArr.vettore_visualizzato_let(x + 1, 0, val1)

						Next x

						OffsetByte += (potArr.BreakPoint2_Count * SingleValueNByte2)

					End If

				End If

			Else

				' Equispaced axes store no bytes. Header values are spread evenly over the axis
				' scaling's one-byte raw range 0..255 and clamped to the value at 255; a scaling
				' that maps raw r to r, with 6 points, gives a step of 51 and headers 0, 51, 102,
				' 153, 204, 255. Axis entries in the raw matrix are not written in this branch.
				OffsetByte = 0

				min = MessageBoxHelper.RawToEngineering(2UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed) - MessageBoxHelper.RawToEngineering(1UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed)
				max = MessageBoxHelper.RawToEngineering(255UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed)
				range = MessageBoxHelper.RawToEngineering(255UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed) - MessageBoxHelper.RawToEngineering(0UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed)
				StepVal = range / (potArr.BreakPoint1_Count - 1)

				n = MessageBoxHelper.RawToEngineering(0UL, potArr.BreakPoint1_ScalingOrFormula, 1, potArr.BreakPoint1_Signed)
				For x = 0 To potArr.BreakPoint1_Count - 1

					If n > max Then n = max
					grid.Columns(x).HeaderText = FORMATTA_VALORE(n, potArr.BreakPoint1_Format)
					n += StepVal

				Next x

				' The second axis follows the same even spread, only for more than one row.
				If potArr.BreakPoint2_Count > 1 Then

					min = MessageBoxHelper.RawToEngineering(2UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed) - MessageBoxHelper.RawToEngineering(1UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed)
					max = MessageBoxHelper.RawToEngineering(255UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed)
					range = MessageBoxHelper.RawToEngineering(255UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed) - MessageBoxHelper.RawToEngineering(0UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed)
					StepVal = range / (potArr.BreakPoint2_Count - 1)

					n = MessageBoxHelper.RawToEngineering(0UL, potArr.BreakPoint2_ScalingOrFormula, 1, potArr.BreakPoint2_Signed)

					For x = 0 To potArr.BreakPoint2_Count - 1

						If n > max Then n = max
						grid.Rows(x).HeaderCell.Value = FORMATTA_VALORE(n, potArr.BreakPoint2_Format)
						n += StepVal

					Next x

				End If

			End If

			' Matrix download: BreakPoint2_Count times BreakPoint1_Count values of
			' SingleValueNByte bytes from DataRow_OffsetByte + OffsetByte; 3 rows of 4 two-byte
			' values at offset 16 cover bytes 16 to 39.
			If Not EnsureMemoryRangeLoaded(potArr.DataRow_OffsetByte + OffsetByte, potArr.DataRow_OffsetByte + OffsetByte + (potArr.BreakPoint2_Count * potArr.BreakPoint1_Count * SingleValueNByte) - 1, CtrlWin, potArr, arraybitefromef) Then GoTo finishGrid
			'da off a off + off1 + count

			Dim timeRead, timeSet, tickStart, tickEnd As Long

			' timeRead and timeSet add up the milliseconds spent converting values and writing
			' cells over the whole loop.
			timeRead = 0
			timeSet = 0

			For y = 1 To potArr.BreakPoint2_Count
				For z = 1 To potArr.BreakPoint1_Count

					tickStart = My.Computer.Clock.TickCount

					' Row-major addressing: cell (y, z) lies at OffsetByte + ((y - 1) *
					' BreakPoint1_Count + (z - 1)) * SingleValueNByte past DataRow_OffsetByte.
					' With offset 16, 4 columns and 2 bytes, cell (2, 3) is at 16 + (4 + 2) * 2 =
					' 28.
					byteIndex = potArr.DataRow_OffsetByte + OffsetByte
					byteIndex += (y - 1) * potArr.BreakPoint1_Count * SingleValueNByte
					byteIndex += (z - 1) * SingleValueNByte

					vals(1) = potArr.TabellaGetByte(byteIndex, arraybitefromef)
					If SingleValueNByte = 2 Then
						vals(2) = potArr.TabellaGetByte(byteIndex + 1, arraybitefromef)
						val1 = AssembleBytesToLong(vals, SingleValueNByte, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB)
					Else
						val1 = vals(1)
					End If

					n = MessageBoxHelper.RawToEngineering(val1, potArr.DataRow_Var_ScalingOrFormula, SingleValueNByte, potArr.DataRow_Signed)

					tickEnd = My.Computer.Clock.TickCount
					timeRead += tickEnd - tickStart

					tickStart = My.Computer.Clock.TickCount

					grid.Rows(y - 1).Cells(z - 1).Value = FORMATTA_VALORE(n, potArr.DataRow_Var_Format)

					tickEnd = My.Computer.Clock.TickCount
					timeSet += tickEnd - tickStart

					' The raw value goes to 1-based matrix position (y, z), which matches grid
					' cell (y - 1, z - 1).
					potArr.vettore_visualizzato_let(y, z, val1)

				Next z
			Next y

			grid.TopLeftHeaderCell.Style.ForeColor = ApplicationState.CellForeColor
			grid.TopLeftHeaderCell.Style.BackColor = ApplicationState.CellBackColor

			' A map gets the label " BP2 \ BP1 ", plus the slice label and formatted slice value
			' in parentheses when there is a third axis; a one-row curve gets only the BP1 label.
			If potArr.BreakPoint2_Count > 1 Then
				s = " "
				s += Trim(potArr.BreakPoint2_Label) + " \ " + Trim(potArr.BreakPoint1_Label)

				If potArr.BreakPoint3_Exists Then
					s += "(" + potArr.BreakPoint3_Label & " :" & FORMATTA_VALORE(d, potArr.BreakPoint3_Format) & ")"
				End If

				s += " "

				grid.TopLeftHeaderCell.Value = s
			Else

				s = " "
				s += Trim(potArr.BreakPoint1_Label)
				s += " "
				grid.TopLeftHeaderCell.Value = s

			End If

			grid.ColumnHeadersDefaultCellStyle.BackColor = ApplicationState.HeaderBackColor
			grid.RowHeadersDefaultCellStyle.BackColor = ApplicationState.HeaderBackColor

			grid.DefaultCellStyle.ForeColor = ApplicationState.CellForeColor
			grid.DefaultCellStyle.BackColor = ApplicationState.CellBackColor


			' Copies the whole displayed matrix, axis rows and columns included (indices 0 to each
			' count), into the default matrix, so after a load both hold what was just read.
			For y = 0 To potArr.BreakPoint2_Count
				For z = 0 To potArr.BreakPoint1_Count
					potArr.vettore_default_let(y, z, potArr.vettore_visualizzato_get(y, z))
				Next z
			Next y

			' SyncLinkedAxes can hide repeated axis columns or rows and overwrite cells in both
			' grid and matrix; it runs after the default matrix copy.
			SyncLinkedAxes(windowIndex, CtrlWin, potArr, grid)

			FillPotentiometerGrid = True

' Reached on success and after any failed download: columns are sized to their content and
' visibility is restored as described above.
finishGrid:
			grid.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
			grid.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
			grid.Visible = wasVisible And ApplicationState.IsOnline
			grid.Refresh()

		End Function

		''' <summary>
		''' Sets both header backgrounds to the application header color; FillPotentiometerGrid
		''' calls it before clearing the grid and sets the same colors again after filling.
		''' </summary>
		Public Sub ApplyHeaderStyle(ByRef grid As DBDataGridView)

			grid.RowHeadersDefaultCellStyle.BackColor = ApplicationState.HeaderBackColor
			grid.ColumnHeadersDefaultCellStyle.BackColor = ApplicationState.HeaderBackColor

		End Sub

		''' <summary>
		''' Downloads the inclusive range startByte..endByte, relative to the table start, into
		''' arraybitefromef. Returns False without any read when the control has no base device name
		''' or that device's static table start address is not valid; otherwise returns
		''' DownloadTableBytes' result. Each call reads from the device again.
		''' </summary>
		Public Function EnsureMemoryRangeLoaded(startByte As Integer, endByte As Integer, ByRef CtrlWin As CtrlWinClass, ByRef SideGridTab As Controllo_tipo_potenziometro, ByRef arraybitefromef() As Byte) As Boolean

			If CtrlWin.DbMisBasePuro_get() = "" Then Return False

			If Not MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).StaticTableStartAddress.IsOK() Then Return False

			Return DownloadTableBytes(startByte, endByte, SideGridTab, arraybitefromef)

		End Function

		''' <summary>
		''' Loads the table layout with LoadCalibrationDefinition; on success sends the control's
		''' calibration data through CalibrationWindowLoader and returns True. On failure, if the
		''' control's calibration record has a non-blank object GUID, that record is sent with code
		''' 1150 and no byte list, and False is returned. LoadCalibrationDefinition receives the
		''' local columnSize of 1, while ColumnSizeByte goes only to SendControlCalibrationData.
		''' </summary>
		Public Function TryApplyCalibration(FirstLoad As Boolean, device_index As Short, ByVal _update_controllo_da_vettore_DbDeviceDiverso As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, sCalibrationTypeID As String, sReferenceChannel As String, ColumnSizeByte As Short, ByRef potVetRis As Controllo_tipo_potenziometro, ByRef CtrlWin As CtrlWinClass) As Boolean

			Dim columnSize As Short = 1

			If LoadCalibrationDefinition(_update_controllo_da_vettore_DbDeviceDiverso, sCalibrationTypeID, device_index, columnSize, sReferenceChannel, CtrlWin, potVetRis) Then

				CalibrationWindowLoader.SendControlCalibrationData(FirstLoad, CtrlWin, ColumnSizeByte)

				Return True

			End If

			If New String(CtrlWin.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then

				CommandSender.SendCalibrationData(CtrlWin.CalibrazionePassaggio, 1150, Nothing)

			End If

			Return False

		End Function

		''' <summary>
		''' Finds where the calibration table lives on the device and whether a password guards it,
		''' then stores device name, start address, length, map-open content, static address, update
		''' delay, page size and read-only flag in potVetRis. It exits without changes when offline,
		''' when the device dataset can't be selected, when an address or the length can't be read,
		''' or when length and start already match the stored ones.
		''' </summary>
		Public Sub LoadCalibrationTable(windindex As Integer, sDeviceNameWithoutLabel As String, CtrlWin As CtrlWinClass, ByRef potVetRis As Controllo_tipo_potenziometro)

			Dim dbtname As String

			dbtname = ""

			Dim dbtAKArr As New AddressS

			Dim offset As Long

			Dim VarIniAddress As New AddressS
			Dim VarReadAddress As New AddressS
			Dim StaticTableOffset As New AddressS

			Dim tabellalunghezza As Integer

			Dim sDeviceNameWithLabel As String

			sDeviceNameWithLabel = sDeviceNameWithoutLabel

			' Offline, the potentiometer keeps whatever table data it had before.
			If Not ApplicationState.IsOnline Then Exit Sub '--> // DEV-ECT-1481

			''''''''''
			''' Expanded Variable Tables
			'''
			If Not ApplicationState.FormStates(windindex).setCurrentDtb(MainForm.MainWindow, MainForm.RemoteDeviceManager, sDeviceNameWithLabel, MainForm.DeviceTable) Then Exit Sub

			Dim LoadOnLine As Boolean

			LoadOnLine = False

			Dim sContenutoCampoGetPassClon As String
			Dim sContenutoCampoGetPass As String

			' dbtname starts empty and is passed here together with the form's dataset and
			' encryption flag; every lookup below uses the values this call leaves in them.
			DeviceProperties.GetMainDevicePropertiesByDeviceIndex(MainForm.DeviceTable, MainForm.CommChannels(0).ECTCommObj, CommModes.DefaultMode, ApplicationState.IsOnline, LoadOnLine _
												, True, True _
												, ApplicationState.FormStates(windindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset _
												, ApplicationState.FormStates(windindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, dbtname _
												, MainForm.DeviceTable.GetDevice_MainIndex(sDeviceNameWithLabel))

			' The clone string is later stored in ContenutoCampoPerAperturaMappa and used to open
			' the map; whether it is empty is also passed to
			' GetParolaFlagDaIndirizzoAssolutoInizioTab1 below.
			sContenutoCampoGetPassClon = MainForm.CommChannels(0).ECTCommObj.ContenutoCampoGetPassSt(ApplicationState.FormStates(windindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset)
			sContenutoCampoGetPass = MainForm.CommChannels(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(ApplicationState.FormStates(windindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset) 'faccio in modo che sia vuoto solo se la get pass è vuota

			Dim memoryMapRows As DataRow()

			' Calibration-array memory map rows in Counter order; memoryMapRows(0) supplies the
			' base start address below, so at least one such row is required.
			memoryMapRows = ApplicationState.FormStates(windindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("MemoryMap").Select("CalibrationType=" & Str(EvneZa.TipoAreaDati.CalibrazioneArray), "Counter ASC")

			''''
			''' Limitation (MaxDwnldSize) to filtering Area Table UpToDown Map for First Displaying MemoryMap related to Potentiometers
			'''
			Dim memoryMapRows_download_AreaMap() As DataRow = New DataRow(-1) {}
			Dim memoryMapRows_upload_AreaMap() As DataRow = New DataRow(-1) {}
			Dim memoryMapRows_download_AreaMap_editable() As DataRow = New DataRow(-1) {}
			Dim memoryMapRows_download_AreaMap_exportable() As DataRow = New DataRow(-1) {}
			' Splits those rows into download, upload, editable and exportable sets; only the
			' editable set is used below, at index areaIndex - 1.
			MainForm.DeviceTable.ricavaInsiemi_download_upload_editable_exportable(memoryMapRows, EvneZa.TipoAreaDati.CalibrazioneArray, memoryMapRows_download_AreaMap, memoryMapRows_upload_AreaMap, memoryMapRows_download_AreaMap_editable, memoryMapRows_download_AreaMap_exportable)

			VarIniAddress = MainForm.CommChannels(0).ECTCommObj.Get_XA_AMMStartAddress(ApplicationState.IsOnline, dbtname, memoryMapRows(0), "XA_AMMStartAddress")
			If Not VarIniAddress.IsOK() Then Exit Sub

			Dim Ldd As Short

			' Ldd and areaIndex are both 1, so only the first editable area is used; when there is
			' none, message 31 is shown with the index and nothing is loaded.
			Ldd = 1

			Dim areaIndex As Short
			areaIndex = Ldd

			If memoryMapRows_download_AreaMap_editable.Length < areaIndex Then
				MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 31, New String() {Str(areaIndex)})
				Exit Sub
			End If

			dbtAKArr = MainForm.CommChannels(0).ECTCommObj.Get_XA_AMMStartAddress(ApplicationState.IsOnline, dbtname, memoryMapRows_download_AreaMap_editable(areaIndex - 1), "XA_AMMStartAddress")
			If Not dbtAKArr.IsOK() Then Exit Sub
			If Not MainForm.CommChannels(0).ECTCommObj.GetLunghezzaTabella(ApplicationState.IsOnline, memoryMapRows_download_AreaMap_editable(areaIndex - 1), dbtname, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", tabellalunghezza) Then Exit Sub
			' Reports whether the table is password-protected and, when it is, fills
			' VarReadAddress for the offset calculation below.
			potVetRis.Parola_richiesta = MainForm.CommChannels(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(memoryMapRows_download_AreaMap_editable(areaIndex - 1), dbtname, EvneZa.ContenutoCampoStpp(sContenutoCampoGetPass), sContenutoCampoGetPassClon <> "", VarReadAddress)

			If potVetRis.Parola_richiesta Then

				' A protected table without a valid read address shows message 32 and loads
				' nothing.
				If Not VarReadAddress.IsOK Then

					MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 32, New String() {})
					Exit Sub

				End If

				' The offset is the base start minus the read address, and the static table offset
				' is the table start moved back by it: base 0x8000, read 0x2000 and table 0x9000
				' give offset 0x6000 and static offset 0x3000. A table start below the offset
				' would go negative, so the address is left in its initialized state instead.
				offset = CLng(VarIniAddress.ReadOnlyAddressValue) - CLng(VarReadAddress.ReadOnlyAddressValue)

				If dbtAKArr.ReadOnlyAddressValue < offset Then

					StaticTableOffset.Initialize()

				Else

					StaticTableOffset.SetAddress(CULng(dbtAKArr.ReadOnlyAddressValue - offset))

				End If

			End If

			' Same length and start as already stored: the password prompt is skipped and stored
			' values stay as they are.
			If potVetRis.NumBytesTabella = tabellalunghezza And potVetRis.iniziotabella = dbtAKArr.ReadOnlyAddressValue Then Exit Sub

			''''
			''' Autorization PasswordRequest And StoreCommand
			Dim passwordAccepted As Boolean
			passwordAccepted = False

			If potVetRis.Parola_richiesta Then

				' After a wrong or missing password has been flagged, no prompt is shown again;
				' ResetPasswordState clears the flag.
				If CtrlWin.StoreMap_ECUOnLine_WrongOrMissingPassword Then

					passwordAccepted = False

				Else

					Dim abort1 As Boolean
					Dim passwordChanged As Boolean

					abort1 = False
					passwordChanged = False

					' On an accepted password the map is opened and the stored map installed, and
					' a changed password is passed on with the session key. A rejected prompt that
					' was not aborted sets the flag so later calls skip the prompt.
					If MainForm.PasswordManager.Check_Parola_Tabelle(MainForm.StoreForm.Text, ApplicationState.IsOnline, MainForm.CommChannels(0).ECTCommObj, dbtname, StaticTableOffset.ReadOnlyAddressValue, Ldd, MainForm.MessageTexts, ApplicationState.MessageLanguage, False, abort1, passwordChanged) Then

						passwordAccepted = True

						MainForm.CommChannels(0).ECTCommObj.ApriMappa(dbtname, sContenutoCampoGetPassClon, Ldd, ApplicationState.IsOnline)

						WaitDialog.InstallStoredMap(windindex, dbtname, 1, Ldd, StaticTableOffset, CtrlWin.StoreDescriptorName)

						If passwordChanged Then

							ProcessAndWindowModule.CalibrationPasswordHasChanged(1, Ldd, CommandSender.GetSessionKey())

						End If

					Else

						passwordAccepted = False
						If Not abort1 Then CtrlWin.StoreMap_ECUOnLine_WrongOrMissingPassword = True

					End If

				End If

			End If

			''''
			If Not potVetRis.Parola_richiesta Or passwordAccepted Then

				' Table identity is stored only when no password is needed or it was accepted;
				' otherwise DeviceName keeps its previous value, and FillPotentiometerGrid stops
				' early while it is empty.
				potVetRis.DeviceName = dbtname
				potVetRis.iniziotabella = dbtAKArr.ReadOnlyAddressValue
				potVetRis.NumBytesTabella = tabellalunghezza

				potVetRis.ContenutoCampoPerAperturaMappa = sContenutoCampoGetPassClon

				potVetRis.IndirizzoAssolutoWwTabSelezionata = CType(StaticTableOffset.Clone(), AddressS)

				'POT_ByteUpdateDelay
				potVetRis.POT_ByteUpdateDelay = CLng(MainForm.CommChannels(0).ECTCommObj.ByteUpdateDelayFromOpenedDatabase(memoryMapRows_download_AreaMap_editable(areaIndex - 1), ""))

				'PageSize
				Dim PageSizeFromDatabaseStatus As Boolean

				potVetRis.POT_PageSize = MainForm.CommChannels(0).ECTCommObj.PageSizeFromOpenedDatabase(memoryMapRows_download_AreaMap_editable(areaIndex - 1), "", PageSizeFromDatabaseStatus)

				potVetRis.ReadOnlyCalibration = MainForm.CommChannels(0).ECTCommObj.ReadOnlyFromOpenedDatabase(memoryMapRows_download_AreaMap_editable(areaIndex - 1))

			End If

		End Sub

		''' <summary>
		''' Reopens the stored map when online and the table has map-open content, points
		''' DataRow_OffsetByte at the current third-axis slice's start, then rebuilds the grid and
		''' returns FillPotentiometerGrid's result. bp_3d_corrente must be chosen before the call,
		''' as UpdateAnimationCharts does.
		''' </summary>
		Public Function RefreshPotentiometerGrid(windowIndex As Integer, CtrlWin As CtrlWinClass, potArr As Controllo_tipo_potenziometro, grid As DBDataGridView) As Boolean

			If ApplicationState.IsOnline And potArr.ContenutoCampoPerAperturaMappa <> "" Then

				Dim GetPassword As String
				GetPassword = CalibrationWindowLoader.GetDisplayTitle(CtrlWin)

				WaitDialog.OpenStoredMap(windowIndex, potArr.DeviceName, 1, CtrlWin.StoreDescriptorName, StoreStatus.LoadCurves, potArr.ContenutoCampoPerAperturaMappa, potArr.Parola_richiesta, potArr.IndirizzoAssolutoWwTabSelezionata, GetPassword, False)

			End If

			If potArr.BreakPoint3_Exists Then

				' get active break3d

				potArr.DataRow_OffsetByte = potArr.get_break_3d_byte_inizio(potArr.bp_3d_corrente)

			End If

			Return FillPotentiometerGrid(windowIndex, CtrlWin, potArr, grid)

		End Function


		''' <summary>
		''' Brings a control's calibration table into use: selects the device dataset, resolves and
		''' checks the calibration type, loads the table address unless skipTableLoad is set, loads
		''' the layout and, on success, reads slice values, picks the nearest slice, resets
		''' highlight tracking and shows the side grid. It acts only when the table is bound with
		''' PotArrayType 0, has no start address yet, or was not loaded correctly. sideGridShown
		''' reports whether ShowSideGrid was called.
		''' </summary>
		Public Sub HandleCalibrationEdit(FirstLoad As Boolean, ByRef CtrlWinSide As CtrlWinClass, ColumnSizeByte As Short, Optional skipTableLoad As Boolean = False, Optional ByRef sideGridShown As Boolean = False)

			sideGridShown = False

			Dim windexBase As Short

			windexBase = CtrlWinSide.windowindex

			Dim applied As Boolean
			Dim found As Boolean
			Dim potArr As Controllo_tipo_potenziometro

			potArr = ApplicationState.WindowHandlers(CtrlWinSide.windowindex).GetPotentiometer(CtrlWinSide.MyKeyInCollection, found)

			If (potArr.PotArrayType = 0 And PotentiometerState.IsTableBound(CtrlWinSide)) Or potArr.iniziotabella = 0 Or Not potArr.tabellaCollegatacaricataCorrettamente Then

				' A missing start address forces the table load even if the caller asked to skip
				' it.
				If potArr.iniziotabella = 0 Then skipTableLoad = False

				''''
				''' carica tabella e formule e limiti
				If ApplicationState.FormStates(windexBase).setCurrentDtb(MainForm.MainWindow, MainForm.RemoteDeviceManager, CtrlWinSide.DbMisCompleto_get(), MainForm.DeviceTable) Then

					' ResolveCalibrationType can replace or clear StoreDescriptorName, which
					' HasValidCalibrationType then looks up, so the two calls must stay in this
					' order.
					ResolveCalibrationType(windexBase, ApplicationState.FormStates(windexBase).update_controllo_da_vettore_DbDeviceDiverso.Dataset, CtrlWinSide)
					If HasValidCalibrationType(ApplicationState.FormStates(windexBase).update_controllo_da_vettore_DbDeviceDiverso.Dataset, CtrlWinSide) Then

						If Not skipTableLoad Then

							''''''''''''
							' test if static table is valid and then if table is expanded
							Dim StaticTableStartAddress As New AddressS
							' The table is loaded only when the static table start is valid and
							' the control is bound to a table.
							StaticTableStartAddress = MainForm.CommChannels(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(ApplicationState.IsOnline, CtrlWinSide.DbMisBasePuro_get(), False)
							If StaticTableStartAddress.IsOK() And PotentiometerState.IsTableBound(CtrlWinSide) Then

								LoadCalibrationTable(CtrlWinSide.windowindex, CtrlWinSide.DbMisCompleto_get(), CtrlWinSide, potArr)

							End If

						End If

						' With a rejected or missing password nothing is applied, and the side
						' grid is hidden by giving its layout column zero width.
						If Not CtrlWinSide.StoreMap_ECUOnLine_WrongOrMissingPassword Then

							Dim referenceChannel As String = ""

							' The reference channel used to select definition rows is the factory
							' name for ELF-oriented devices and the static table index otherwise.
							If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinSide.DbMisBasePuro_get()).ElfOriented Then

								referenceChannel = Trim(CtrlWinSide.VarAddressAndSize.VarSource.FactoryName)

							Else

								referenceChannel = Trim(CStr(CtrlWinSide.VarAddressAndSize.VarSource.StaticTableIndex))

							End If

							''''
							applied = TryApplyCalibration(FirstLoad _
													 , windexBase _
													 , ApplicationState.FormStates(windexBase).update_controllo_da_vettore_DbDeviceDiverso _
													 , Trim(CtrlWinSide.StoreDescriptorName) _
													 , referenceChannel _
													 , ColumnSizeByte _
													 , potArr _
													 , CtrlWinSide)

							' Slice values are read from the device before
							' FindNearestBreakPoint3Index so it compares against current values;
							' "no" markers and row and column 0 clear the highlight tracking.
							If applied Then

								RefreshBreakPoint3Values(CtrlWinSide)

								potArr.bp_3d_corrente = FindNearestBreakPoint3Index(CtrlWinSide)
								potArr.lastdato1 = "no"
								potArr.lastdato2 = "no"
								potArr.ultimaRigaModificata = 0
								potArr.ultimaColonnaModificata = 0

								'DEV-ECT-1418
								CtrlWinSide.CorrectionTypeDaDDBReadOnly = -1 'nessuna correzione

								' The correction type is -1 at this point: while it stays below 1,
								' ComputeCorrection and UpdateCellValue return without effect and
								' HighlightCurrentCell uses the no-correction color.
								PotentiometerState.InitializeCorrection(CtrlWinSide, potArr)

								''''
								''' splitter
								If Not skipTableLoad Then

									' With skipTableLoad the side grid is not shown and
									' PotArrayType is set to 0 instead.
									ApplicationState.WindowHandlers(CtrlWinSide.windowindex).ShowSideGrid(True, CtrlWinSide, -1, False, True, True)

									sideGridShown = True

								Else

									potArr.PotArrayType = 0

								End If

								ApplicationState.FormStates(CtrlWinSide.windowindex).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

							End If

						Else

							' Hides the side grid and collapses its layout column when the
							' password state blocks applying the calibration.
							potArr.MySideGrid.Visible = False
							potArr.MyLayout.ColumnStyles.Item(1).Width = 0

						End If

					Else

						'DEV-ECT-1418
						CtrlWinSide.CorrectionTypeDaDDBReadOnly = -1 'nessuna correzione

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Marks the grid cell nearest to the live reading: rowvalue is matched against column
		''' header values and colvalue against row header values, the previous highlight is cleared,
		''' the new cell is colored by correction state and the view scrolled so it sits near the
		''' middle. It does nothing unless the form is loaded and the map visible, and searches
		''' again only when a reading, at one decimal, or the color has changed.
		''' </summary>
		Public Sub HighlightCurrentCell(ByRef CtrlWin As CtrlWinClass, ByRef potenziometro As Controllo_tipo_potenziometro,
								 ByRef grid As DBDataGridView, ByRef xdim As Short, ByRef ydim As Short, ByRef rowvalue As Double, ByRef colvalue As Double)

			If Not ApplicationState.FormStates(CtrlWin.windowindex).Loaded Then Exit Sub
			If Not CtrlWin.StoreMapVisibility Then Exit Sub

			Dim d As Double

			Dim itmp1 As Short

			Dim nearestrow, nearestcol, maxh, maxv As Short
			Dim minh, minv As Double

			Dim corrValue As Double
			Dim corrRaw As ULong
			Dim newValue As Double
			Dim newRaw As ULong

			Dim coloresfondo As Color
			Dim coloretesto As Color = ApplicationState.HighlightForeColor

			' Color rules: read-only color without an active calibration session, with storing
			' disabled or with a read-only table; no-correction color for a correction type
			' outside 1..3; otherwise changed or unchanged, depending on whether ComputeCorrection
			' would alter the current cell.
			If Not PotentiometerState.CalibrationSessionActive Or Not CtrlWin.StoreToCalibration1Enable Or potenziometro.ReadOnlyCalibration Then
				coloresfondo = ApplicationState.ReadOnlyHighlightColor
			Else

				If (CtrlWin.CorrectionTypeDaDDBReadOnly < 1) Or (CtrlWin.CorrectionTypeDaDDBReadOnly > 3) Then

					coloresfondo = ApplicationState.NoCorrectionHighlightColor

				Else

					If ComputeCorrection(CtrlWin, corrValue, corrRaw, newValue, newRaw) Then

						coloresfondo = ApplicationState.ChangedHighlightColor

					Else

						coloresfondo = ApplicationState.UnchangedHighlightColor

					End If

				End If

			End If

			Dim outstr As String
			outstr = ".0"

			' Readings are compared as strings in the "########0.0" format, so only a change
			' visible at one decimal starts a new search.
			If potenziometro.lastdato1 <> NUM_to_STRINGA_formato(rowvalue, "########0" & outstr) _
										Or potenziometro.lastdato2 <> NUM_to_STRINGA_formato(colvalue, "########0" & outstr) _
										Or potenziometro.UltimoColoreSfondoEvidenziato <> coloresfondo Then

				' Starting from Double.MinValue makes the first header always closer. Headers are
				' parsed with Val, so a header that does not start with a number counts as 0. The
				' scan runs downward with a strict comparison, so on a tie the higher index wins.
				minh = Double.MinValue
				minv = Double.MinValue

				maxv = grid.Rows.Count - 1
				maxh = grid.Columns.Count - 1

				For itmp1 = maxh To 0 Step -1

					d = Val(grid.Columns.Item(itmp1).HeaderCell.Value)

					If Math.Abs(d - rowvalue) < Math.Abs(minh - rowvalue) Then

						minh = d
						nearestcol = itmp1

					End If

				Next itmp1

				' Rows are searched only when there are at least two; with one, row 0 is used.
				If maxv > 0 Then
					For itmp1 = maxv To 0 Step -1

						d = Val(grid.Rows.Item(itmp1).HeaderCell.Value)

						If Math.Abs(d - colvalue) < Math.Abs(minv - colvalue) Then

							minv = d
							nearestrow = itmp1

						End If

					Next itmp1
				End If

				' Same cell and same color as last time: nothing is repainted; only the lastdato
				' strings are updated below.
				If nearestrow = potenziometro.ultimaRigaModificata And nearestcol = potenziometro.ultimaColonnaModificata And potenziometro.UltimoColoreSfondoEvidenziato = coloresfondo Then

				Else

					ClearCellHighlight(CtrlWin, potenziometro, grid, xdim, ydim)

					grid.Rows(nearestrow).Cells(nearestcol).Style.ForeColor = coloretesto
					grid.Rows(nearestrow).Cells(nearestcol).Style.BackColor = coloresfondo
					potenziometro.UltimoColoreSfondoEvidenziato = coloresfondo

					Dim visibleRows, visibleCols, halfRows, halfCols, firstRow, firstCol As Integer

					' visibleRows falls back to 7 if the division fails. It is the grid height
					' over the last row's height minus one: 200 over 21 rounds to 10, giving 9
					' rows and halfRows 4.
					visibleRows = 7
					Try
						visibleRows = CInt(grid.Height / grid.Rows(grid.RowCount - 1).Height) - 1
					Catch ex As Exception
						SuperDebugPrint(ex.Message)
					End Try

					visibleCols = ApplicationState.VisibleColumnCount
					halfRows = (visibleRows - 1) \ 2
					halfCols = (visibleCols - 1) \ 2

					''----------------------------------------------
					If halfRows > nearestrow Then halfRows = nearestrow
					' The half spans are capped by the cell's own index so the first displayed row
					' or column never goes below 0. When the index equals the half span no shift
					' happens, and a shift applies only if the target row or column is visible, so
					' rows and columns hidden by SyncLinkedAxes are never made the first
					' displayed.
					If halfCols > nearestcol Then halfCols = nearestcol

					firstRow = nearestrow
					If nearestrow > halfRows Then
						If grid.Rows(nearestrow - halfRows).Visible Then
							firstRow = nearestrow - halfRows
						End If
					End If

					firstCol = nearestcol
					If nearestcol > halfCols Then
						If grid.Columns(nearestcol - halfCols).Visible Then
							firstCol = nearestcol - halfCols
						End If
					End If

					' FirstDisplayedCell needs a visible cell; any exception from setting it is
					' only logged.
					If grid.Rows(firstRow).Cells(firstCol).Visible Then

						Try
							grid.FirstDisplayedCell = grid.Rows(firstRow).Cells(firstCol)

						Catch ex As Exception
							SuperDebugPrint(ex.Message)
						End Try

					End If
					''----------------------------------------------

					potenziometro.ultimaRigaModificata = nearestrow
					potenziometro.ultimaColonnaModificata = nearestcol

				End If

				''''
				''' Log fields
				potenziometro.lastdato1 = NUM_to_STRINGA_formato(rowvalue, "########0" & outstr)
				' Both readings are stored after the search, so the next call can tell an
				' unchanged reading and skip the work.
				potenziometro.lastdato2 = NUM_to_STRINGA_formato(colvalue, "########0" & outstr)

			Else
			End If

		End Sub


		''' <summary>
		''' Writes the correction from ComputeCorrection to the last highlighted cell with device
		''' verification, and the same value to neighbouring cells hidden by SyncLinkedAxes so
		''' linked duplicates stay equal. On success it updates the grid cell, queues a
		''' PendingCalibrationWrite with the changed area and the collected byte list, and copies
		''' the cell into the default matrix. CommitPendingCalibrations calls it between SCO_EnWren
		''' and SCO_DisWren.
		''' </summary>
		Public Sub StageCalibrationChange(CtrlWin As CtrlWinClass, potArr As Controllo_tipo_potenziometro)

			Dim n1 As Double
			Dim raw1 As ULong
			Dim d1 As Double
			Dim raw2 As ULong

			Dim writeFailed As Boolean

			If ComputeCorrection(CtrlWin, n1, raw1, d1, raw2) Then

				' The store command stays disabled while writing; CommitPendingCalibrations
				' enables it again at its end.
				If MainForm.StoreForm.StoreCommandEnabled Then

					MainForm.StoreForm.StoreCommandEnabled = False

				End If

				Dim r, c, rp, cp As Short

				r = CShort(potArr.ultimaRigaModificata)
				c = CShort(potArr.ultimaColonnaModificata)

				' Grid indices are 0-based while write and matrix indices are 1-based, hence the +
				' 1.
				rp = r + 1
				cp = c + 1

				Dim changes() As EvneZa.ModifiedByteInfo

				ReDim changes(-1)

				' WriteCellValue resets writeFailed on each call, so after all the calls below it
				' holds the outcome of the last one.
				WriteCellValue(potArr, CtrlWin, n1, d1, rp, cp, changes, True, writeFailed)

				Dim rowIndex, colIndex As Short

				' Walks up from the cell through hidden rows, writing the same value, and stops at
				' the first visible one: for matrix row 5 with grid rows 2 and 3 hidden, matrix
				' rows 4 and 3 are written and the walk stops at visible grid row 1. The column
				' walk below works the same way leftward.
				For rowIndex = rp - 1 To 1 Step -1
					If potArr.MySideGrid.Rows(rowIndex - 1).Visible = True Then Exit For
					WriteCellValue(potArr, CtrlWin, n1, d1, rowIndex, cp, changes, True, writeFailed)
				Next rowIndex

				For colIndex = cp - 1 To 1 Step -1
					If potArr.MySideGrid.Columns(colIndex - 1).Visible = True Then Exit For
					WriteCellValue(potArr, CtrlWin, n1, d1, rp, colIndex, changes, True, writeFailed)
				Next colIndex

				' When both the column and the row just before the cell are hidden, the whole
				' block above and to the left is written too, so the hidden corner of a linked
				' area matches.
				If cp > 1 And rp > 1 Then
					If Not potArr.MySideGrid.Columns(cp - 1 - 1).Visible And Not potArr.MySideGrid.Rows(rp - 1 - 1).Visible Then
						For colIndex = cp - 1 To 1 Step -1
							For rowIndex = rp - 1 To 1 Step -1
								WriteCellValue(potArr, CtrlWin, n1, d1, rowIndex, colIndex, changes, True, writeFailed)
							Next rowIndex
						Next colIndex
					End If
				End If

				If writeFailed = False Then

					If potArr.MySideGrid.Visible Then
						potArr.MySideGrid.Rows(r).Cells(c).Value = FORMATTA_VALORE(d1, potArr.DataRow_Var_Format)
					End If

					Dim pnw As EvneZa.PassaggioDatiEditazioneCalibrazione

					pnw = New EvneZa.PassaggioDatiEditazioneCalibrazione
					pnw = CtrlWin.CalibrazionePassaggio

					' The changed area is reported as the whole data block, table start plus data
					' offset with the data size, not just the edited cell.
					pnw.ChangedMemoryAreaStartAddress = CType(potArr.iniziotabella + potArr.DataRow_OffsetByte, UInt32)
					pnw.ChangedMemoryAreaSize = potArr.DataRow_Size

					Dim pendingWrite As PendingCalibrationWrite
					pendingWrite.Calibration = pnw
					pendingWrite.ByteChanges = changes
					pendingWrites.Add(pendingWrite)

					potArr.vettore_default_let(rp, cp, potArr.vettore_visualizzato_get(rp, cp))

				End If

			End If

		End Sub


		''' <summary>
		''' Shows rawValue, clamped to the data scaling's range, in cell (r, c) of the side grid and
		''' copies entry (r, c) from the displayed to the default matrix. Nothing happens when the
		''' correction type is below 1 or when both r and c are 0. rawValue itself is not stored in
		''' the displayed matrix here.
		''' </summary>
		Public Sub UpdateCellValue(CtrlWin As CtrlWinClass, r As Short, c As Short, rawValue As ULong)

			Dim windexBase As Short
			Dim found As Boolean
			Dim potArr As Controllo_tipo_potenziometro

			windexBase = CtrlWin.windowindex
			potArr = ApplicationState.WindowHandlers(CtrlWin.windowindex).GetPotentiometer(CtrlWin.MyKeyInCollection, found)

			If CtrlWin.CorrectionTypeDaDDBReadOnly < 1 Then Exit Sub

			Dim d, lowLimit, highLimit, limit1, limit2 As Double

			Dim raw As ULong
			Dim nByte As Integer

			If r > 0 Or c > 0 Then

				lowLimit = Double.MaxValue
				highLimit = Double.MinValue

				' Any width other than 1 is treated as 2 for conversion and limits.
				If potArr.NByteSingleValue = 1 Then
					nByte = 1
				Else
					nByte = 2
				End If

				With potArr

					raw = rawValue

					d = Bintoing_X(raw, .DataRow_Var_ScalingOrFormula.G1, .DataRow_Var_ScalingOrFormula.O1, .DataRow_Var_ScalingOrFormula.G2, .DataRow_Var_ScalingOrFormula.O2, nByte, .DataRow_Signed)

					' MinMaxIngCalcolato gives the two ends of the representable engineering
					' range, in either order; they are sorted before clamping.
					MinMaxIngCalcolato(.DataRow_Var_ScalingOrFormula.G1, .DataRow_Var_ScalingOrFormula.O1, .DataRow_Var_ScalingOrFormula.G2, .DataRow_Var_ScalingOrFormula.O2, nByte, 0, .DataRow_Signed, .DataRow_Float, limit1, limit2, 0, 0)
					If limit1 < limit2 Then
						lowLimit = limit1
						highLimit = limit2
					Else
						lowLimit = limit2
						highLimit = limit1
					End If

					If d > highLimit Then d = highLimit
					If d < lowLimit Then d = lowLimit

					' Converting to raw and back makes d a value the table can hold, the same one
					' the device would get.
					raw = Ingtobin_X(d, .DataRow_Var_ScalingOrFormula.G1, .DataRow_Var_ScalingOrFormula.O1, .DataRow_Var_ScalingOrFormula.G2, .DataRow_Var_ScalingOrFormula.O2, nByte, .DataRow_Signed, False)
					d = Bintoing_X(raw, .DataRow_Var_ScalingOrFormula.G1, .DataRow_Var_ScalingOrFormula.O1, .DataRow_Var_ScalingOrFormula.G2, .DataRow_Var_ScalingOrFormula.O2, nByte, .DataRow_Signed)

					If .MySideGrid.Visible Then
						.MySideGrid.Rows(r).Cells(c).Value = FORMATTA_VALORE(d, .DataRow_Var_Format)
					End If

					.vettore_default_let(r, c, .vettore_visualizzato_get(r, c))

				End With
			Else


			End If

		End Sub

		''' <summary>
		''' Restores normal colors on the last highlighted cell when its row and column lie inside
		''' the grid. Does nothing if the form at windexBase is not loaded or the map is hidden.
		''' </summary>
		Public Sub ClearCellHighlight(ByRef CtrlWin As CtrlWinClass, ByRef potenziometro As Controllo_tipo_potenziometro, ByRef grid As DBDataGridView, windexBase As Short, controlId As Integer)

			If Not ApplicationState.FormStates(windexBase).Loaded Then Exit Sub
			If Not CtrlWin.StoreMapVisibility Then Exit Sub

			If potenziometro.ultimaRigaModificata >= 0 And potenziometro.ultimaRigaModificata < grid.Rows.Count And (potenziometro.ultimaColonnaModificata >= 0 And potenziometro.ultimaColonnaModificata < grid.Columns.Count) Then

				grid.Rows(potenziometro.ultimaRigaModificata).Cells(potenziometro.ultimaColonnaModificata).Style.ForeColor = ApplicationState.CellForeColor
				grid.Rows(potenziometro.ultimaRigaModificata).Cells(potenziometro.ultimaColonnaModificata).Style.BackColor = ApplicationState.CellBackColor

			End If

		End Sub


		''' <summary>
		''' Converts the old and new engineering values to raw bytes with the data scaling and the
		''' device byte order, writes and verifies them at the cell's table offset when
		''' writeToDevice is set, and stores newRaw in displayed matrix entry (r, c). r and c are
		''' 1-based; equispaced tables skip any entry with r or c at 0, the others skip only (0, 0).
		''' A failed write shows message 33, sets writeFailed and leaves the matrix unchanged.
		''' </summary>
		Public Sub WriteCellValue(ByRef PotArr As Controllo_tipo_potenziometro, ByRef CtrlWinCopy As CtrlWinClass, oldValue As Double, newValue As Double, r As Short, c As Short,
								 ByRef changes() As EvneZa.ModifiedByteInfo, ByVal writeToDevice As Boolean,
								  ByRef writeFailed As Boolean)

			Dim OffsetByte As Integer
			Dim newRaw, oldRaw As ULong

			Dim bytes(10), bytesl(10) As Byte '11 byte, 0 è dummy

			writeFailed = False

			If Not PotArr.EquiSpaced Then

				If Not PotArr.BreakPoint3_Exists Then

					OffsetByte = 0
					If r = 0 And c = 0 Then Exit Sub

					If Not PotArr.SharedAxesBased Then

						' Inline axes sit before the matrix and are sized here with
						' NByteSingleValue. With 4 BP1 and 3 BP2 points of 2 bytes the offset is
						' 14, so cell (2, 3) lands at 14 + (4 + 2) * 2 = 26 past
						' DataRow_OffsetByte.
						OffsetByte += (PotArr.BreakPoint1_Count * PotArr.NByteSingleValue)
						If PotArr.BreakPoint2_Exists Then
							OffsetByte += (PotArr.BreakPoint2_Count * PotArr.NByteSingleValue)
						End If

					End If

					oldRaw = Ingtobin_X(oldValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
					' Bytes go to buffer positions 1 and 2 in the order set by the device's LSBMSB
					' flag; old bytes feed the change list, new bytes are written.
					SplitWordToBytes(oldRaw, CByte(PotArr.NByteSingleValue), bytes, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

					newRaw = Ingtobin_X(newValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
					SplitWordToBytes(newRaw, CByte(PotArr.NByteSingleValue), bytesl, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

					If writeToDevice Then
						If Not WriteAndVerifyBytes(CtrlWinCopy.windowindex, PotArr, PotArr.DataRow_OffsetByte + ((r - 1) * PotArr.BreakPoint1_Count + (c - 1)) * PotArr.NByteSingleValue + OffsetByte, bytes, bytesl, changes, PotArr.NByteSingleValue) Then

							ShowWriteFailure(PotArr.DeviceName)

							writeFailed = True

							Return

						End If
					End If

					PotArr.vettore_visualizzato_let(r, c, CInt(newRaw))

				Else

					' Cuboid layout: the slice value comes first, so the matrix offset starts at
					' one value width before the axis bytes are added.
					OffsetByte = (1 * PotArr.NByteSingleValue)

					If r = 0 And c = 0 Then Exit Sub

					If Not PotArr.SharedAxesBased Then

						OffsetByte += (PotArr.BreakPoint1_Count * PotArr.NByteSingleValue)
						If PotArr.BreakPoint2_Exists Then
							OffsetByte += (PotArr.BreakPoint2_Count * PotArr.NByteSingleValue)
						End If

					End If

					oldRaw = Ingtobin_X(oldValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
					SplitWordToBytes(oldRaw, CByte(PotArr.NByteSingleValue), bytes, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

					newRaw = Ingtobin_X(newValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
					SplitWordToBytes(newRaw, CByte(PotArr.NByteSingleValue), bytesl, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

					If writeToDevice Then
						If Not WriteAndVerifyBytes(CtrlWinCopy.windowindex, PotArr, PotArr.DataRow_OffsetByte + ((r - 1) * PotArr.BreakPoint1_Count + (c - 1)) * PotArr.NByteSingleValue + OffsetByte, bytes, bytesl, changes, PotArr.NByteSingleValue) Then

							ShowWriteFailure(PotArr.DeviceName)

							writeFailed = True

							Return

						End If
					End If

					PotArr.vettore_visualizzato_let(r, c, CInt(newRaw))

				End If

			Else

				' Equispaced tables store no axis bytes, so the matrix starts at
				' DataRow_OffsetByte and axis entries cannot be written.
				OffsetByte = 0

				If r = 0 Or c = 0 Then Exit Sub

				oldRaw = Ingtobin_X(oldValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
				SplitWordToBytes(oldRaw, CByte(PotArr.NByteSingleValue), bytes, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

				newRaw = Ingtobin_X(newValue, PotArr.DataRow_Var_ScalingOrFormula.G1, PotArr.DataRow_Var_ScalingOrFormula.O1, PotArr.DataRow_Var_ScalingOrFormula.G2, PotArr.DataRow_Var_ScalingOrFormula.O2, PotArr.NByteSingleValue, PotArr.DataRow_Signed, False)
				SplitWordToBytes(newRaw, CByte(PotArr.NByteSingleValue), bytesl, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWinCopy.DbMisBasePuro_get()).LSBMSB, writeFailed)

				If writeToDevice Then
					If Not WriteAndVerifyBytes(CtrlWinCopy.windowindex, PotArr, PotArr.DataRow_OffsetByte + ((r - 1) * PotArr.BreakPoint1_Count + (c - 1)) * PotArr.NByteSingleValue + OffsetByte, bytes, bytesl, changes, PotArr.NByteSingleValue) Then

						ShowWriteFailure(PotArr.DeviceName)

						writeFailed = True

						Return

					End If
				End If

				PotArr.vettore_visualizzato_let(r, c, CInt(newRaw))

			End If

		End Sub

		''' <summary>
		''' Writes byteCount bytes at iniziotabella + relativeOffset, then reads them back until
		''' they match. The bytes are sent only once and the loop only repeats the read. Before each
		''' retry, write-enable is dropped, the stored map is reopened and write-enable is restored.
		''' The loop ends on a match or once 500 ms have passed since the start mark set after the
		''' write. The result is True only if the final read matched.
		''' </summary>
		Public Function WriteAndVerifyBytes(windindex As Integer, potArr As Controllo_tipo_potenziometro, relativeOffset As Long, ByRef oldBytes() As Byte, ByRef newBytes() As Byte, ByRef changes() As EvneZa.ModifiedByteInfo, byteCount As Integer) As Boolean

			Dim rc0 As Boolean
			Dim byteIdx As Integer

			rc0 = True

			Dim address As ULong
			Dim firstIndex As Integer

			address = CULng(potArr.iniziotabella + relativeOffset)
			' New entries are appended after those already in changes, so one list can collect the
			' bytes of several cells.
			firstIndex = changes.Length

			ReDim Preserve changes(changes.Length - 1 + byteCount)

			For byteIdx = 1 To byteCount
				' Offsets are table-relative and advance byte by byte: relative offset 26 with 2
				' bytes adds entries 26 and 27, with old values taken from positions 1 and 2.
				changes(firstIndex + byteIdx - 1).offset = CInt(relativeOffset + byteIdx - 1)
				changes(firstIndex + byteIdx - 1).valueBefore = oldBytes(byteIdx)
			Next byteIdx

			Dim startTick As Double
			Dim attempts As Integer
			' Bytes are sent from newBytes positions 1 to byteCount at the absolute address.
			MainForm.CommChannels(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(potArr.DeviceName, address, newBytes, 1, byteCount)

			TimeModule.msPause(10)

			startTick = My.Computer.Clock.TickCount

			attempts = 0

			Dim readBack() As Byte
			Dim analyzed As Boolean

			Do

				attempts += 1

				rc0 = True

				Dim j As Integer

				ReDim readBack(-1)

				' A read counts only if exactly byteCount bytes come back; readBack is 1-based
				' like newBytes.
				If MainForm.CommChannels(0).ECTCommObj.SCO_ReadCAN_versioni(ApplicationState.IsOnline, potArr.DeviceName, address, byteCount, readBack, analyzed) = byteCount Then

					Select Case byteCount
						Case 1

							If readBack(1) <> newBytes(1) Then
								rc0 = False
							End If

							' valueAfter always records what was actually read back, also on a
							' mismatch.
							changes(firstIndex).valueAfter = readBack(1)

						Case 2

							If readBack(1) <> newBytes(1) Or readBack(2) <> newBytes(2) Then
								rc0 = False
							End If

							changes(firstIndex).valueAfter = readBack(1)
							changes(firstIndex + 1).valueAfter = readBack(2)

						Case Else

							For j = 1 To byteCount

								If readBack(j) <> newBytes(j) Then
									rc0 = False
								End If

								changes(firstIndex + j - 1).valueAfter = readBack(j)

							Next j
					End Select

				Else
					rc0 = False
				End If

				If rc0 Then Exit Do

				MainForm.CommChannels(0).ECTCommObj.SCO_DisWren()

				Dim password As String
				password = CalibrationWindowLoader.GetDisplayTitle(GlobalState.CurrentControl)

				WaitDialog.OpenStoredMap(windindex, potArr.DeviceName, 1, GlobalState.CurrentControl.StoreDescriptorName, StoreStatus.LoadCurves, potArr.ContenutoCampoPerAperturaMappa, potArr.Parola_richiesta, potArr.IndirizzoAssolutoWwTabSelezionata, password, False)

				MainForm.CommChannels(0).ECTCommObj.SCO_EnWren()

			Loop Until ((My.Computer.Clock.TickCount - startTick) >= 500)

			Return rc0

		End Function

		''' <summary>
		''' Writes the pending correction of every updatable, visible, table-bound, store-enabled
		''' potentiometer across loaded forms, then sends the queued records. It exits at once if
		''' storing is disabled, no writable potentiometer exists or commands are still pending. The
		''' 3D display is off during the run and restored at nosave, where the store command is
		''' enabled again and a refresh requested. Order matters: write-enable on, stage all
		''' controls, write-enable off, then send.
		''' </summary>
		Public Sub CommitPendingCalibrations()

			Dim writablePotFound As Boolean
			Dim anyPotFound As Boolean
			pendingWrites.Clear()
			Dim x As Short

			Dim found As Boolean
			Dim control As CtrlWinClass

			CheckPotentiometerState(anyPotFound, writablePotFound)

			' The early exit happens before the 3D flag is saved, so nothing needs restoring on
			' that path.
			If Not PotentiometerState.StoreEnabled Or Not writablePotFound Or CommandSender.PendingCommandCount <> 0 Then Exit Sub

			MainForm.StoreForm.StoreCommandEnabled = False 'senza correzioni aggiuntive


			Dim saved3DEnabled As Boolean
			'STEP0 DISABLE 3D DISPLAY CALIBRATION AREA COMMIT INTO 3d
			saved3DEnabled = MainForm.Display3DEnabled
			' The saved flag is written back at nosave on every later path.
			MainForm.Display3DEnabled = False

			Threading.Thread.Sleep(250)

			'STEP1
			If anyPotFound Then

				If Not writablePotFound Then

					'Warning!!! There are No Calibration Potentiometer Active With Store To Calibration Enabled
					MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 145, New String() {})
					GoTo nosave

				End If

			Else

				GoTo nosave

			End If

			MainForm.CommChannels(0).ECTCommObj.SCO_EnWren()

			For x = 0 To UBound(ApplicationState.FormStates, 1)

				If ApplicationState.FormStates(x).Loaded Then

					For Each control In ApplicationState.Controls

						'Ricerca fra tutti i controlli della maschera
						If control.windowindex = x Then

							Select Case control.tipo
								Case TipoControllo.Potenziometrico

									' Same conditions as CheckPotentiometerState except the
									' last-read result; read-only tables are skipped as well.
									If Trim(control.StoreDescriptorName) <> "" And PotentiometerState.IsTableBound(control) And control.CtrlAggiornabile And control.StoreToCalibration1Enable And control.StoreMapVisibility Then

										Dim potArr As Controllo_tipo_potenziometro
										potArr = ApplicationState.WindowHandlers(control.windowindex).GetPotentiometer(control.MyKeyInCollection, found)

										If Not potArr.ReadOnlyCalibration Then

											StageCalibrationChange(control, potArr)

										End If

									End If

							End Select

						End If

					Next control

				End If

			Next x

			'STOP STORE COMMAND
			MainForm.CommChannels(0).ECTCommObj.SCO_DisWren()

			' Aggiusto il valore per visualizzare 0 / 1 nei potenziometri dopo lo standBy
			If ApplicationState.StandbyMode = 1 Then

				' In standby mode 1 each potentiometer's displayed binary string is reset to its
				' default binary value and redrawn, slider bytes are refreshed per loaded form,
				' and modified parameters are cleared when a calibration session is active.
				Dim formIndex As Short

				For formIndex = 0 To UBound(ApplicationState.FormStates, 1)

					If ApplicationState.FormStates(formIndex).Loaded Then

						For Each control In ApplicationState.Controls

							If control.windowindex = formIndex Then

								If control.tipo = TipoControllo.Potenziometrico Then

									control.LastF4ValoreBinarioPotComeStringa = Trim(Str(control.CustomDatoDefaultInBinario_positivo))

									PotentiometerState.RefreshDisplay(control)

								End If

							End If

						Next control

					End If

					'aggiorna i byte di tutti i potenziometri che corrispondono ad uno slider
					If ApplicationState.FormStates(formIndex).Loaded Then ApplicationState.WindowHandlers(formIndex).UpdateSliderBytes()

				Next formIndex

				If PotentiometerState.CalibrationSessionActive Then

					'Svuota i parametri modificati su ECU dopo la sessione di calibrazione
					WaitDialog.ClearModifiedParameters()

				End If

			End If

			' commit into 3d object
			Dim pendingWrite As PendingCalibrationWrite
			' Each queued record is sent with code 1300 and its byte list, after write-enable is
			' already off.
			For Each pendingWrite In pendingWrites
				CommandSender.SendCalibrationData(pendingWrite.Calibration, 1300, pendingWrite.ByteChanges)
			Next pendingWrite

' Reached from both early branches and after a normal run; the store command is enabled again and
' the saved 3D state restored in every case.
nosave:

			MainForm.StoreForm.StoreCommandEnabled = True

			WaitDialog.RefreshRequired = True
			MainForm.Display3DEnabled = saved3DEnabled

		End Sub

		''' <summary>
		''' Reads each third-axis slice value from the device, at each slice's start byte, and
		''' stores it in engineering units with let_break_3d_valore. A slice whose download fails
		''' keeps its previous value. Each slice uses a fresh buffer.
		''' </summary>
		Public Sub RefreshBreakPoint3Values(CtrlWin As CtrlWinClass)

			Dim y As Double

			Dim bpIndex As Integer
			Dim windexBase As Short
			Dim potArr As Controllo_tipo_potenziometro
			Dim found As Boolean

			windexBase = CtrlWin.windowindex
			potArr = ApplicationState.WindowHandlers(CtrlWin.windowindex).GetPotentiometer(CtrlWin.MyKeyInCollection, found)

			If Not potArr.BreakPoint3_Exists Then Exit Sub

			With potArr

				For bpIndex = 1 To .numero_di_break_3d

					Dim arraybitefromef(1000000) As Byte

					If EnsureMemoryRangeLoaded(.get_break_3d_byte_inizio(bpIndex), .get_break_3d_byte_inizio(bpIndex) + .NByteSingleValue - 1, CtrlWin, potArr, arraybitefromef) Then

						Dim z As UShort

						If .NByteSingleValue = 2 Then
							Dim vals(2) As Byte
							' The bytes are read at the slice's table-relative offset, the same
							' index DownloadTableBytes wrote them to.
							vals(1) = arraybitefromef(.get_break_3d_byte_inizio(bpIndex))
							vals(2) = arraybitefromef(.get_break_3d_byte_inizio(bpIndex) + 1)
							z = CUShort(AssembleBytesToLong(vals, .NByteSingleValue, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(potArr.DeviceName).LSBMSB))
						Else
							z = arraybitefromef(.get_break_3d_byte_inizio(bpIndex))
						End If

						y = MessageBoxHelper.RawToEngineering(z, potArr.BreakPoint3_ScalingOrFormula, .NByteSingleValue, potArr.BreakPoint3_Signed)

						.let_break_3d_valore(bpIndex, y)

					End If

				Next bpIndex

			End With

		End Sub


		''' <summary>
		''' Returns the 1-based index of the slice whose value is closest to the third-axis
		''' reference reading, or -1 when there is no third axis. On a tie the lower index wins;
		''' with no slices it returns 1. A failed channel read leaves referenceValue at 0, so the
		''' slice closest to 0 is chosen.
		''' </summary>
		Public Function FindNearestBreakPoint3Index(CtrlWin As CtrlWinClass) As Integer

			Dim referenceValue As Double
			Dim bpIndex As Integer
			Dim nvl As Double
			Dim windexBase As Short
			Dim nn As Integer
			Dim potArr As Controllo_tipo_potenziometro
			Dim found As Boolean

			windexBase = CtrlWin.windowindex
			potArr = ApplicationState.WindowHandlers(CtrlWin.windowindex).GetPotentiometer(CtrlWin.MyKeyInCollection, found)

			FindNearestBreakPoint3Index = -1

			If Not potArr.BreakPoint3_Exists Then

				'do nothing

			Else

				Dim scanningPotenziometro As Controllo_tipo_potenziometro

				scanningPotenziometro = potArr
				ReadReferenceChannel(CtrlWin, potArr, referenceValue, potArr.BreakPoint3_ReferenceChannel)

				nvl = Double.MaxValue
				With scanningPotenziometro

					nn = 1

					For bpIndex = 1 To .numero_di_break_3d

						If Math.Abs(referenceValue - .get_break_3d_valore(bpIndex)) < nvl Then

							nn = bpIndex
							nvl = Math.Abs(referenceValue - .get_break_3d_valore(bpIndex))

						End If

					Next bpIndex

					FindNearestBreakPoint3Index = nn

				End With

			End If

		End Function

		''' <summary>
		''' For types 2 and 4 (columns) and 3 and 5 (rows, then columns) of non-equispaced tables,
		''' axis points equal to the first point are treated as linked: each such column is shown
		''' while the one before it is hidden, and all earlier columns get its values in matrix and
		''' grid. Axis 10, 10, 10, 20 leaves only columns 2 and 3 visible, with columns 0 and 1
		''' holding column 2's values. Skipped when LinkedAxesMode is 1.
		''' </summary>
		Public Sub SyncLinkedAxes(windowIndex As Integer, CtrlWin As CtrlWinClass, potArr As Controllo_tipo_potenziometro, grid As DBDataGridView)

			If ApplicationState.LinkedAxesMode = 1 Then Exit Sub

			Dim righe As Short
			Dim colonne As Short
			Dim ch As Short
			Dim firstValue As Integer

			'DEV-ECT-1614 - CODICE SPOSTATO DENTRO CASE

			Select Case potArr.PotArrayType

				Case 2, 4

					If Not potArr.EquiSpaced Then

						firstValue = potArr.vettore_visualizzato_get(0, 1)

						grid.Columns(0).Visible = True

						For colonne = 2 To grid.Columns.Count

							If potArr.vettore_visualizzato_get(0, colonne) = firstValue Then

								grid.Columns(colonne - 1 - 1).Visible = False
								grid.Columns(colonne - 1).Visible = True

								For ch = 1 To colonne - 1

									For righe = 1 To grid.Rows.Count

										If potArr.vettore_visualizzato_get(righe, ch) <> potArr.vettore_visualizzato_get(righe, colonne) Then

											potArr.vettore_visualizzato_let(righe, ch, potArr.vettore_visualizzato_get(righe, colonne))
											UpdateGridCell(potArr, righe, ch, grid)

										End If

									Next righe

								Next ch

							Else

								grid.Columns(colonne - 1).Visible = True

							End If

						Next colonne

					End If

				Case 3, 5

					If Not potArr.EquiSpaced Then

						firstValue = potArr.vettore_visualizzato_get(1, 0)

						grid.Rows(0).Visible = True

						For righe = 2 To grid.Rows.Count

							If potArr.vettore_visualizzato_get(righe, 0) = firstValue Then

								grid.Rows(righe - 1 - 1).Visible = False
								grid.Rows(righe - 1).Visible = True

								For ch = 1 To righe - 1

									For colonne = 1 To grid.Columns.Count

										If potArr.vettore_visualizzato_get(ch, colonne) <> potArr.vettore_visualizzato_get(righe, colonne) Then

											potArr.vettore_visualizzato_let(ch, colonne, potArr.vettore_visualizzato_get(righe, colonne))
											UpdateGridCell(potArr, ch, colonne, grid)

										End If

									Next colonne

								Next ch

							Else

								grid.Rows(righe - 1).Visible = True

							End If

						Next righe

						firstValue = potArr.vettore_visualizzato_get(0, 1)

						grid.Columns(0).Visible = True

						For colonne = 2 To grid.Columns.Count

							If potArr.vettore_visualizzato_get(0, colonne) = firstValue Then

								grid.Columns(colonne - 1 - 1).Visible = False
								grid.Columns(colonne - 1).Visible = True

								For ch = 1 To colonne - 1

									For righe = 1 To grid.Rows.Count

										If potArr.vettore_visualizzato_get(righe, ch) <> potArr.vettore_visualizzato_get(righe, colonne) Then

											potArr.vettore_visualizzato_let(righe, ch, potArr.vettore_visualizzato_get(righe, colonne))
											UpdateGridCell(potArr, righe, ch, grid)

										End If

									Next righe

								Next ch

							Else

								grid.Columns(colonne - 1).Visible = True

							End If

						Next colonne

					End If

			End Select

		End Sub

		''' <summary>
		''' Converts matrix entry (r, c) with the scaling of its role (row 0 the BP1 axis, column 0
		''' the BP2 axis, otherwise data) and writes it to the 0-based cell, column header or row
		''' header. Only a visible grid is updated; every conversion uses NByteSingleValue and
		''' DataRow_Signed.
		''' </summary>
		Public Sub UpdateGridCell(ByRef potArr As Controllo_tipo_potenziometro, r As Short, c As Short, ByRef grid As DBDataGridView)

			' solo 3 direzioni possibili
			' y break point 1
			' x break point 2
			' Var

			Dim valore As ULong
			Dim value As Double
			Dim FlagCol As String

			valore = CType(potArr.vettore_visualizzato_get(r, c), ULong)

			Select Case r

				Case 0

					value = Bintoing_X(valore, potArr.BreakPoint1_ScalingOrFormula.G1, potArr.BreakPoint1_ScalingOrFormula.O1, potArr.BreakPoint1_ScalingOrFormula.G2, potArr.BreakPoint1_ScalingOrFormula.O2, potArr.NByteSingleValue, potArr.DataRow_Signed)
					FlagCol = potArr.BreakPoint1_Format

				Case Else

					Select Case c

						Case 0

							value = Bintoing_X(valore, potArr.BreakPoint2_ScalingOrFormula.G1, potArr.BreakPoint2_ScalingOrFormula.O1, potArr.BreakPoint2_ScalingOrFormula.G2, potArr.BreakPoint2_ScalingOrFormula.O2, potArr.NByteSingleValue, potArr.DataRow_Signed)
							FlagCol = potArr.BreakPoint2_Format

						Case Else

							value = Bintoing_X(valore, potArr.DataRow_Var_ScalingOrFormula.G1, potArr.DataRow_Var_ScalingOrFormula.O1, potArr.DataRow_Var_ScalingOrFormula.G2, potArr.DataRow_Var_ScalingOrFormula.O2, potArr.NByteSingleValue, potArr.DataRow_Signed)
							FlagCol = potArr.DataRow_Var_Format

					End Select

			End Select

			If grid.Visible Then

				If r > 0 And c > 0 Then
					grid.Rows(r - 1).Cells(c - 1).Value = FORMATTA_VALORE(value, FlagCol)
				Else

					If r = 0 Then
						grid.Columns(c - 1).HeaderText = FORMATTA_VALORE(value, FlagCol)
					Else

						If c = 0 Then
							grid.Rows(r - 1).HeaderCell.Value = FORMATTA_VALORE(value, FlagCol)
						End If

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Computes the corrected value for the last highlighted cell and returns True only when it
		''' differs from the current value after rounding through raw. Type 1 adds the control's
		''' scaled value, type 2 scales by that percentage, and type 3 replaces the value when the
		''' control's device raw is at least 4, returning False otherwise. The result is clamped to
		''' the data range: current 50, type 2, correction 10 gives 55; type 1 with -60 over a range
		''' 0..100 gives 0.
		''' </summary>
		Public Function ComputeCorrection(CtrlWin As CtrlWinClass, ByRef currentValue As Double, ByRef currentRaw As ULong, ByRef correctedValue As Double, ByRef correctedRaw As ULong) As Boolean

			Dim lowLimit, highLimit As Double
			Dim limit1, limit2 As Double

			Dim windexBase As Short
			Dim potArr As Controllo_tipo_potenziometro
			Dim found As Boolean

			windexBase = CtrlWin.windowindex
			potArr = ApplicationState.WindowHandlers(CtrlWin.windowindex).GetPotentiometer(CtrlWin.MyKeyInCollection, found)

			ComputeCorrection = False

			If CtrlWin.CorrectionTypeDaDDBReadOnly < 1 Then

				Exit Function

			Else

				Dim r, c As Integer
				Dim correction As Double
				Dim deviceRaw As Integer

				' The last highlighted grid position is 0-based, so + 1 gives the matrix entry
				' holding the current raw value.
				r = potArr.ultimaRigaModificata + 1
				c = potArr.ultimaColonnaModificata + 1

				With CtrlWin

					correction = .Dato_ING_Scaled
					deviceRaw = CInt(.ValoreBinarioDaDevice_positivo)

					If c > 0 Or r > 0 Then

						lowLimit = Double.MaxValue
						highLimit = Double.MinValue

						Dim NByteSingleValuePotenziometro As Integer
						If potArr.NByteSingleValue = 1 Then
							NByteSingleValuePotenziometro = 1
						Else
							NByteSingleValuePotenziometro = 2
						End If

						currentRaw = CULng(potArr.vettore_visualizzato_get(r, c))

						currentValue = Bintoing_X(currentRaw, potArr.DataRow_Var_ScalingOrFormula.G1, potArr.DataRow_Var_ScalingOrFormula.O1, potArr.DataRow_Var_ScalingOrFormula.G2, potArr.DataRow_Var_ScalingOrFormula.O2, NByteSingleValuePotenziometro, potArr.DataRow_Signed)

						MinMaxIngCalcolato(potArr.DataRow_Var_ScalingOrFormula.G1 _
										   , potArr.DataRow_Var_ScalingOrFormula.O1 _
										   , potArr.DataRow_Var_ScalingOrFormula.G2 _
										   , potArr.DataRow_Var_ScalingOrFormula.O2 _
										   , NByteSingleValuePotenziometro _
										   , 0 _
										   , potArr.DataRow_Signed _
										   , potArr.DataRow_Float _
										   , limit1 _
										   , limit2 _
										   , 0 _
										   , 0)
						If limit1 < limit2 Then

							lowLimit = limit1
							highLimit = limit2

						Else

							lowLimit = limit2
							highLimit = limit1

						End If

						Select Case CtrlWin.CorrectionTypeDaDDBReadOnly

							Case 1 '+ Corr

								correctedValue = currentValue + correction

							Case 2 '% Corr

								correctedValue = currentValue * ((100 + correction) / 100)

							Case 3 ' Percorso Taratura

								If deviceRaw >= 4 Then

									correctedValue = correction

								Else

									Exit Function

								End If

						End Select

						If correctedValue > highLimit Then correctedValue = highLimit
						If correctedValue < lowLimit Then correctedValue = lowLimit

						correctedRaw = Ingtobin_X(correctedValue, potArr.DataRow_Var_ScalingOrFormula.G1, potArr.DataRow_Var_ScalingOrFormula.O1, potArr.DataRow_Var_ScalingOrFormula.G2, potArr.DataRow_Var_ScalingOrFormula.O2, NByteSingleValuePotenziometro, potArr.DataRow_Signed, False)
						correctedValue = Bintoing_X(correctedRaw, potArr.DataRow_Var_ScalingOrFormula.G1, potArr.DataRow_Var_ScalingOrFormula.O1, potArr.DataRow_Var_ScalingOrFormula.G2, potArr.DataRow_Var_ScalingOrFormula.O2, NByteSingleValuePotenziometro, potArr.DataRow_Signed)

						ComputeCorrection = (correctedValue <> currentValue)

					Else


					End If

				End With

			End If

		End Function

		''' <summary>
		''' Reads NByteSingleValue bytes one at a time from consecutive device addresses starting at
		''' iniziotabella and places them in a 4-byte array, in read order when the device's LSBMSB
		''' flag is set and reversed otherwise, then combines them with CalcolavaloreDaArray. For
		''' two bytes without the flag, the first read goes to index 1 and the second to index 0.
		''' Returns False at the first failed byte, leaving p_controllo_scritto_in_ram unchanged.
		''' </summary>
		Private Function ReadMultiByteValue(formIndex As Short, ByRef PotArr As Controllo_tipo_potenziometro, iniziotabella As Integer, ContenutoCampoGetPassOPP As String, StartAddressDaInserire As ULong, ByRef p_controllo_scritto_in_ram As UInteger, ByRef VarReadRetrocompatibile As Boolean, arraybitefromef() As Byte) As Boolean

			Dim valueBytes(3) As Byte
			Dim firstIndex As Short
			Dim lastIndex As Short
			Dim byteIdx, readCount, stepValue As Short
			Dim j As Short

			Dim alreadyLoaded As Boolean

			alreadyLoaded = False

			ReadMultiByteValue = False

			Select Case MathModule.LimitaIntegerA(4, PotArr.NByteSingleValue)

				Case Is = 1

					stepValue = 1

					firstIndex = 0
					lastIndex = 0

				Case Else

					If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(ContenutoCampoGetPassOPP).LSBMSB Then
						firstIndex = 0
						lastIndex = PotArr.NByteSingleValue - 1
						stepValue = 1
					Else
						firstIndex = PotArr.NByteSingleValue - 1
						lastIndex = 0
						stepValue = -1
					End If

			End Select

			System.Array.Clear(valueBytes, 0, valueBytes.Length)

			readCount = -1
			For byteIdx = firstIndex To lastIndex Step stepValue

				readCount += 1

				' alreadyLoaded stays False, so every byte comes from the device; the offset
				' advances by one per read whichever array index it fills.
				j = ReadByteValue(formIndex, ContenutoCampoGetPassOPP, StartAddressDaInserire, iniziotabella + readCount, 1, alreadyLoaded, VarReadRetrocompatibile, arraybitefromef)
				If j >= 0 Then
					valueBytes(byteIdx) = CByte(j)
				Else
					GoTo readFailed
				End If

			Next byteIdx

			p_controllo_scritto_in_ram = MathModule.CalcolavaloreDaArray(valueBytes)

			ReadMultiByteValue = True

readFailed:

		End Function

		''' <summary>
		''' Downloads startByte..endByte, inclusive and relative to the table, in one request at
		''' iniziotabella + startByte, and copies buffer positions 1 to byteCount into
		''' arraybitefromef at the same relative offsets; start 16 and end 39 move 24 bytes. Returns
		''' True only when the download call returns 1.
		''' </summary>
		Public Function DownloadTableBytes(startByte As Integer, endByte As Integer, potArr As Controllo_tipo_potenziometro, ByRef arraybitefromef() As Byte) As Boolean

			DownloadTableBytes = False

			Dim byteCount As Integer
			byteCount = (endByte - startByte) + 1

			Dim downloadBuffer() As Byte
			ReDim downloadBuffer((byteCount - 1))

			Dim k As Integer

			If MainForm.CommChannels(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(True, potArr.DeviceName, CULng(potArr.iniziotabella + startByte), CLng(byteCount), downloadBuffer) = 1 Then

				For k = 0 To byteCount - 1

					potArr.TabellaLetByte(startByte + k, downloadBuffer(k + 1), arraybitefromef)

				Next k

				DownloadTableBytes = True

			Else

				DownloadTableBytes = False

			End If

exitPoint:
			Exit Function
			Resume exitPoint
			Resume Next

		End Function

		''' <summary>
		''' Finds the definition row for a calibration type and reference channel by trying
		''' CalibrationCurves, then CalibrationMaps, then CalibrationCuboids, and loads the data row
		''' and three axis definitions from the first usable match. Curves and maps need exactly one
		''' row after reduction; cuboids accept any non-empty set and also load every slice's start
		''' offset. condizioneReferenceChannel ends as 1 on success and 2 whenever False is
		''' returned.
		''' </summary>
		Public Function LoadCalibrationDefinition(_update_controllo_da_vettore_DbDeviceDiverso As DisplayFormStateClass.update_controllo_da_vettore_DbDeviceDiverso_Type, sCalibrationTypeID As String, device_index As Short, ColumnSizeByte As Integer, sReferenceChannel As String, ByRef CtrlWin As CtrlWinClass, ByRef potVetRis As Controllo_tipo_potenziometro) As Boolean

			potVetRis.condizioneReferenceChannel = 0
			potVetRis.numero_di_break_3d = 0
			potVetRis.bp_3d_corrente = 0

			'DEV-ECT-1418
			potVetRis.LimitBasedCalibrationScalings = False
			potVetRis.LimitsData = False
			potVetRis.FormulaBasedCalibrationScalings = False
			potVetRis.FormulaData = False

			Dim calibrationRows() As DataRow

			Dim CalibrationTypes_IsValidated_ColumnExists As Boolean
			CalibrationTypes_IsValidated_ColumnExists = False

			' The Validated filter is added only for ELF-oriented devices whose dataset has that
			' column in CalibrationTypes.
			If MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented Then

				If _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables.Contains("CalibrationTypes") Then

					If _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationTypes").Columns.Contains("Validated") Then

						CalibrationTypes_IsValidated_ColumnExists = True
					End If

				End If

			End If

			''''
			''' Open Password Features
			Dim CalibrationValues_Open_ColumnExists As Boolean
			CalibrationValues_Open_ColumnExists = False

			' The Open filter is added only for encrypted devices whose CalibrationValues table
			' has an Open column.
			If _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables.Contains("CalibrationValues") Then
				If _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationValues").Columns.Contains("Open") Then

					CalibrationValues_Open_ColumnExists = True

				End If
			End If

			'''''
			''' loads curves
			Dim sQuery As String

			' The filter uses DataTable.Select syntax; the same conditions are rebuilt for the map
			' and cuboid tables below.
			sQuery = "(CalibrationTypeID='" + sCalibrationTypeID + "') And (Var_ReferenceChannel='" + sReferenceChannel + "')"

			If CalibrationTypes_IsValidated_ColumnExists Then
				sQuery += " And (Validated=true)"
			End If

			If CalibrationValues_Open_ColumnExists Then
				If _update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
					sQuery += " And (Open=true)"
				End If
			End If

			calibrationRows = _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCurves").Select(sQuery)

			' riduci righe in base a reference channel
			CommonModuleAC.RiduciRigheInBaseACase2(calibrationRows, "Var_ReferenceChannel", sReferenceChannel, CBool(MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented))


			''''''''''''''''''''''''''''''''''''''''' curve loaded
			If calibrationRows.Length = 1 Then

				potVetRis.condizioneReferenceChannel = 1
				potVetRis.NByteSingleValue = CInt(calibrationRows(0).Item("NByteSingleValue"))

				' Type codes 62 to 65, 67 and 68 are loaded as shared-axis tables; SharedAxesBased
				' must be set before the axis loaders, which branch on it.
				Select Case CInt(calibrationRows(0).Item("Type"))
					Case 62 To 65, 67 To 68
						potVetRis.SharedAxesBased = True
					Case Else
						potVetRis.SharedAxesBased = False
				End Select

				LoadDataRowDefinition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint1Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint2Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint3Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)

				Return True

			End If

			''''''''''''''''''''''''''''''''''''''''' map loaded
			sQuery = "CalibrationTypeID='" + sCalibrationTypeID + "' And Var_ReferenceChannel='" + sReferenceChannel + "'"

			If CalibrationTypes_IsValidated_ColumnExists Then
				sQuery += " And (Validated=true)"
			End If

			If CalibrationValues_Open_ColumnExists Then
				If _update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
					sQuery += " And (Open=true)"
				End If
			End If

			calibrationRows = _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationMaps").Select(sQuery)

			' ritorna righe in base a reference channel vuoto-testor-varlabel
			CommonModuleAC.RiduciRigheInBaseACase2(calibrationRows, "Var_ReferenceChannel", sReferenceChannel, CBool(MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented))

			' Zero or several matching maps both fall through to the cuboid search.
			If calibrationRows.Length = 1 Then

				'''''
				''' la mappa esiste e posso settare anche il formato array
				potVetRis.condizioneReferenceChannel = 1

				Select Case CInt(calibrationRows(0).Item("Type"))
					Case 62 To 65, 67 To 68
						potVetRis.SharedAxesBased = True
					Case Else
						potVetRis.SharedAxesBased = False
				End Select

				LoadDataRowDefinition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint1Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint2Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
				LoadBreakPoint3Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)

				Return True

				'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' cuboid loaded
			Else

				sQuery = "CalibrationTypeID='" + sCalibrationTypeID + "' And Var_ReferenceChannel='" + sReferenceChannel + "'"

				If CalibrationTypes_IsValidated_ColumnExists Then

					sQuery += " And (Validated=true)"

				End If

				If CalibrationValues_Open_ColumnExists Then
					If _update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted Then
						sQuery += " And (Open=true)"
					End If
				End If

				calibrationRows = _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCuboids").Select(sQuery)

				' ritorna righe in base a reference channel vuoto-testor-varlabel
				CommonModuleAC.RiduciRigheInBaseACase2(calibrationRows, "Var_ReferenceChannel", sReferenceChannel, CBool(MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented))


				If calibrationRows.Length > 0 Then

					potVetRis.condizioneReferenceChannel = 1
					potVetRis.SharedAxesBased = False

					LoadDataRowDefinition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
					LoadBreakPoint1Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
					LoadBreakPoint2Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
					LoadBreakPoint3Definition(_update_controllo_da_vettore_DbDeviceDiverso.Dataset, potVetRis, calibrationRows(0), MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)

					Dim cuboidRows As DataRow()
					'Carico i breakpoint relativi al cuboide

					cuboidRows = _update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("CalibrationCuboids").Select("Var_Label='" + CType(calibrationRows(0).Item("Var_Label"), String) + "' And BreakPoint1_Label='" + CType(calibrationRows(0).Item("BreakPoint1_Label"), String) + "' And BreakPoint2_Label='" + CType(calibrationRows(0).Item("BreakPoint2_Label"), String) + "' And BreakPoint3_Label='" + CType(calibrationRows(0).Item("BreakPoint3_Label"), String) + "'")

					potVetRis.numero_di_break_3d = CShort(cuboidRows.Length)

					For k As Integer = 0 To UBound(cuboidRows, 1)

						potVetRis.let_break_3d_byte_inizio(k + 1, CInt(cuboidRows(k).Item("OffsetByte")))

					Next k

					Return True

				Else

					potVetRis.condizioneReferenceChannel = 2

				End If

			End If

			Return False

		End Function

		''' <summary>
		''' Copies the data row's type, spacing, width, offset, size, sign, float flag, label,
		''' format and reference channel into PotArr, then resolves its scaling: a formula when
		''' Var_FormulaID names one that resolves to non-empty text, otherwise the
		''' CalibrationScalings row for Var_ScalingID. A scaling with LimitType above 0 leaves
		''' G1..O2 for ApplyLimitScaling to set later; otherwise they are taken from the row. Each
		''' kind found sets its Based flag.
		''' </summary>
		Private Sub LoadDataRowDefinition(_Dataset As DataSet, ByRef PotArr As Controllo_tipo_potenziometro, PotRow As DataRow, ElfOriented As Boolean)

			PotArr.PotArrayType = CInt(PotRow.Item("Type"))

			' EquiSpaced is read only when the column exists; otherwise PotArr keeps the value it
			' already had.
			If PotRow.Table.Columns.Contains("EquiSpaced") Then
				PotArr.EquiSpaced = CBool(PotRow.Item("EquiSpaced"))
			End If

			PotArr.NByteSingleValue = CInt(PotRow.Item("NByteSingleValue"))

			PotArr.DataRow_FactoryName = CType(PotRow.Item("FactoryName"), String)
			PotArr.DataRow_OffsetByte = CInt(PotRow.Item("OffsetByte"))

			PotArr.DataRow_Size = CInt(PotRow.Item("NByte"))
			PotArr.DataRow_Signed = CBool(PotRow.Item("Signed"))
			Dim elfVarType As Byte

			elfVarType = CByte(PotRow.Item("ELFVarType"))

			PotArr.DataRow_Float = EvneZa.IsFloat(elfVarType)
			PotArr.DataRow_Var_Label = CType(PotRow.Item("Var_Label"), String)
			PotArr.DataRow_Var_Format = CType(PotRow.Item("Var_Format"), String)
			PotArr.DataRow_ReferenceChannel.TemporaryChannelID = CStr(PotRow.Item("Var_ReferenceChannel"))

			Dim dbt_FormulaID As String
			Dim dbt_FormulaDescriptor As String

			dbt_FormulaID = ""
			dbt_FormulaDescriptor = ""

			If PotRow.Table.Columns.Contains("Var_FormulaID") Then

				dbt_FormulaID = CType(PotRow.Item("Var_FormulaID"), String)

				If dbt_FormulaID <> "" Then

					dbt_FormulaDescriptor = ECTCalibrationMethods.GetFormulaDaFormulaID(dbt_FormulaID, _Dataset, CStr(PotRow.Item("CalibrationTypeID")))

					If dbt_FormulaDescriptor = "" Then

						dbt_FormulaID = ""

					End If
				End If

			End If

			If dbt_FormulaID <> "" Then

				PotArr.DataRow_Var_ScalingOrFormula.FormulaID = dbt_FormulaID
				PotArr.DataRow_Var_ScalingOrFormula.Formula = dbt_FormulaDescriptor
				PotArr.FormulaBasedCalibrationScalings = True

			Else

				Dim scalingRows() As DataRow = _Dataset.Tables("CalibrationScalings").Select("(ID = '" & CStr(PotRow.Item("Var_ScalingID")) & "')")

				If scalingRows.Length > 0 Then

					PotArr.DataRow_Var_ScalingOrFormula.ScalingID = CStr(PotRow.Item("Var_ScalingID"))
					PotArr.DataRow_Var_ScalingOrFormula.LimitType = CInt(Val(CType(scalingRows(0).Item("LimitType"), String)))
					PotArr.DataRow_Var_ScalingOrFormula.LimitMode = CInt(Val(CType(scalingRows(0).Item("LimitMode"), String)))
					If PotArr.DataRow_Var_ScalingOrFormula.LimitType > 0 Then

						PotArr.LimitBasedCalibrationScalings = True

					Else

						PotArr.DataRow_Var_ScalingOrFormula.G1 = CType(scalingRows(0).Item("G1"), Double)
						PotArr.DataRow_Var_ScalingOrFormula.O1 = CType(scalingRows(0).Item("O1"), Double)
						PotArr.DataRow_Var_ScalingOrFormula.G2 = CType(scalingRows(0).Item("G2"), Double)
						PotArr.DataRow_Var_ScalingOrFormula.O2 = CType(scalingRows(0).Item("O2"), Double)

					End If

				End If

			End If

		End Sub


		''' <summary>
		''' Loads the first axis from the definition row or, for shared-axis tables, from the
		''' CalibrationSharedAxes row named by BreakPoint1_FactoryName, also recording that record's
		''' offset and value width. Without a shared-axis row the count becomes 0 and nothing else
		''' is loaded. Scaling is resolved as in LoadDataRowDefinition, and the sign comes from the
		''' row's Signed column.
		''' </summary>
		Private Sub LoadBreakPoint1Definition(_Dataset As DataSet, ByRef PotArr As Controllo_tipo_potenziometro, potrow As DataRow, ElfOriented As Boolean)

			Dim prefix As String
			prefix = "BreakPoint1_"

			Dim dbtsq() As DataRow

			dbtsq = New DataRow(-1) {}

			If PotArr.SharedAxesBased Then
				dbtsq = _Dataset.Tables("CalibrationSharedAxes").Select("FactoryName='" & CType(potrow.Item(prefix & "FactoryName"), String) & "'")
				If dbtsq.Length = 0 Then
					PotArr.BreakPoint1_Count = 0
					Exit Sub
				End If

				PotArr.BreakPoint1_SA_FactoryName = CType(dbtsq(0).Item("FactoryName"), String)
				PotArr.BreakPoint1_SA_Offset = CInt(dbtsq(0).Item("OffsetByte"))
				PotArr.BreakPoint1_SA_NbyteSingleValue = MessageBoxHelper.SingleValueByteCount(dbtsq(0))

			Else
				ReDim dbtsq(0)
				dbtsq(0) = potrow
			End If

			PotArr.BreakPoint1_Count = CInt(dbtsq(0).Item("BreakPoint1_Count"))
			PotArr.BreakPoint1_Label = CType(dbtsq(0).Item("BreakPoint1_Label"), String)
			PotArr.BreakPoint1_Format = CType(dbtsq(0).Item("BreakPoint1_Format"), String)
			PotArr.BreakPoint1_Signed = CBool(dbtsq(0).Item("Signed"))
			PotArr.BreakPoint1_ReferenceChannel.InitAsChannel(CStr(dbtsq(0).Item("BreakPoint1_ReferenceChannel")), _Dataset, ElfOriented, ApplicationState.IsOnline)

			Dim dbtFormulaID1 As String
			Dim dbtFormulaDescriptor1 As String
			dbtFormulaID1 = ""
			dbtFormulaDescriptor1 = ""

			If dbtsq(0).Table.Columns.Contains("BreakPoint1_FormulaID") Then
				dbtFormulaID1 = CType(dbtsq(0).Item("BreakPoint1_FormulaID"), String)
				If dbtFormulaID1 <> "" Then
					dbtFormulaDescriptor1 = ECTCalibrationMethods.GetFormulaDaFormulaID(dbtFormulaID1, _Dataset, CStr(dbtsq(0).Item("CalibrationTypeID")))
					If dbtFormulaDescriptor1 = "" Then
						dbtFormulaID1 = ""
					End If
				End If
			End If
			If dbtFormulaID1 <> "" Then
				PotArr.BreakPoint1_ScalingOrFormula.FormulaID = dbtFormulaID1
				PotArr.BreakPoint1_ScalingOrFormula.Formula = dbtFormulaDescriptor1
				PotArr.FormulaBasedCalibrationScalings = True
			Else

				Dim sql1 As String = "(ID='" & CStr(dbtsq(0).Item("BreakPoint1_ScalingID")) & "')"
				Dim dbtsq1() As DataRow = _Dataset.Tables("CalibrationScalings").Select(sql1)

				If dbtsq1.Length > 0 Then
					PotArr.BreakPoint1_ScalingOrFormula.ScalingID = CStr(dbtsq(0).Item("BreakPoint1_ScalingID"))
					PotArr.BreakPoint1_ScalingOrFormula.LimitType = CInt(Val(CType(dbtsq1(0).Item("LimitType"), String)))
					PotArr.BreakPoint1_ScalingOrFormula.LimitMode = CInt(Val(CType(dbtsq1(0).Item("LimitMode"), String)))
					If PotArr.BreakPoint1_ScalingOrFormula.LimitType > 0 Then
						PotArr.LimitBasedCalibrationScalings = True
					Else
						PotArr.BreakPoint1_ScalingOrFormula.G1 = CType(dbtsq1(0).Item("G1"), Double)
						PotArr.BreakPoint1_ScalingOrFormula.O1 = CType(dbtsq1(0).Item("O1"), Double)
						PotArr.BreakPoint1_ScalingOrFormula.G2 = CType(dbtsq1(0).Item("G2"), Double)
						PotArr.BreakPoint1_ScalingOrFormula.O2 = CType(dbtsq1(0).Item("O2"), Double)
					End If
				End If
			End If

		End Sub

		''' <summary>
		''' Works like the first-axis loader with two differences: a definition without a
		''' BreakPoint2_Label column marks the axis absent with count 1 and cleared scaling, giving
		''' a one-row curve; and a shared-axes row is read through its BreakPoint1_ columns. A
		''' missing shared-axes row sets count 0 and marks the axis absent.
		''' </summary>
		Private Sub LoadBreakPoint2Definition(_Dataset As DataSet, ByRef PotArr As Controllo_tipo_potenziometro, potrow As DataRow, ElfOriented As Boolean)

			If potrow.Table.Columns.Contains("BreakPoint2_Label") Then

				Dim prefix As String
				prefix = "BreakPoint2_"

				Dim dbtsq() As DataRow

				dbtsq = New DataRow(-1) {}

				If PotArr.SharedAxesBased Then

					dbtsq = _Dataset.Tables("CalibrationSharedAxes").Select("FactoryName='" & CType(potrow.Item(prefix & "FactoryName"), String) & "'")

					If dbtsq.Length = 0 Then
						PotArr.BreakPoint2_Count = 0
						PotArr.BreakPoint2_Exists = False
						Exit Sub
					End If

					prefix = "BreakPoint1_"

					PotArr.BreakPoint2_SA_FactoryName = CType(dbtsq(0).Item("FactoryName"), String)
					PotArr.BreakPoint2_SA_Offset = CInt(dbtsq(0).Item("OffsetByte"))
					PotArr.BreakPoint2_SA_Nbyte = MessageBoxHelper.SingleValueByteCount(dbtsq(0))

				Else

					ReDim dbtsq(0)
					dbtsq(0) = potrow

				End If


				PotArr.BreakPoint2_Exists = True
				PotArr.BreakPoint2_Count = CInt(dbtsq(0).Item(prefix & "Count"))
				PotArr.BreakPoint2_Label = CType(dbtsq(0).Item(prefix & "Label"), String)
				PotArr.BreakPoint2_Format = CType(dbtsq(0).Item(prefix & "Format"), String)
				PotArr.BreakPoint2_Signed = CBool(dbtsq(0).Item("Signed"))
				PotArr.BreakPoint2_ReferenceChannel.InitAsChannel(CStr(dbtsq(0).Item(prefix & "ReferenceChannel")), _Dataset, ElfOriented, ApplicationState.IsOnline)


				Dim dbt_FormulaID As String
				Dim dbt_FormulaDescriptor As String

				dbt_FormulaID = ""
				dbt_FormulaDescriptor = ""

				If dbtsq(0).Table.Columns.Contains("BreakPoint2_FormulaID") Then

					dbt_FormulaID = CType(dbtsq(0).Item("BreakPoint2_FormulaID"), String)

					If dbt_FormulaID <> "" Then

						dbt_FormulaDescriptor = ECTCalibrationMethods.GetFormulaDaFormulaID(dbt_FormulaID, _Dataset, CStr(dbtsq(0).Item("CalibrationTypeID")))

						If dbt_FormulaDescriptor = "" Then

							dbt_FormulaID = ""

						End If
					End If

				End If

				If dbt_FormulaID <> "" Then

					PotArr.BreakPoint2_ScalingOrFormula.FormulaID = dbt_FormulaID
					PotArr.BreakPoint2_ScalingOrFormula.Formula = dbt_FormulaDescriptor
					PotArr.FormulaBasedCalibrationScalings = True

				Else

					Dim sql2 As String = "(ID='" & CStr(dbtsq(0).Item(prefix & "ScalingID")) & "')"
					Dim dbtsq2() As DataRow = _Dataset.Tables("CalibrationScalings").Select(sql2)
					If dbtsq2.Length > 0 Then

						PotArr.BreakPoint2_ScalingOrFormula.ScalingID = CStr(dbtsq(0).Item(prefix & "ScalingID"))
						PotArr.BreakPoint2_ScalingOrFormula.LimitType = CInt(Val(CType(dbtsq2(0).Item("LimitType"), String)))
						PotArr.BreakPoint2_ScalingOrFormula.LimitMode = CInt(Val(CType(dbtsq2(0).Item("LimitMode"), String)))
						If PotArr.BreakPoint2_ScalingOrFormula.LimitType > 0 Then
							PotArr.LimitBasedCalibrationScalings = True
						Else
							PotArr.BreakPoint2_ScalingOrFormula.G1 = CType(dbtsq2(0).Item("G1"), Double)
							PotArr.BreakPoint2_ScalingOrFormula.O1 = CType(dbtsq2(0).Item("O1"), Double)
							PotArr.BreakPoint2_ScalingOrFormula.G2 = CType(dbtsq2(0).Item("G2"), Double)
							PotArr.BreakPoint2_ScalingOrFormula.O2 = CType(dbtsq2(0).Item("O2"), Double)
						End If
					End If

				End If

			Else

				PotArr.BreakPoint2_Exists = False
				PotArr.BreakPoint2_Count = 1
				PotArr.BreakPoint2_Label = ""
				PotArr.BreakPoint2_Format = ""
				PotArr.BreakPoint2_ReferenceChannel.InitAsChannel("", Nothing, False, False)
				PotArr.BreakPoint2_ScalingOrFormula.FormulaID = ""
				PotArr.BreakPoint2_ScalingOrFormula.ScalingID = ""
				PotArr.BreakPoint2_ScalingOrFormula.LimitType = 0
				PotArr.BreakPoint2_ScalingOrFormula.G1 = 0
				PotArr.BreakPoint2_ScalingOrFormula.O1 = 0
				PotArr.BreakPoint2_ScalingOrFormula.G2 = 0
				PotArr.BreakPoint2_ScalingOrFormula.O2 = 0

			End If

		End Sub

		''' <summary>
		''' Marks the third axis present when the row has a BreakPoint3_Label column and loads its
		''' label, format, sign, reference channel and scaling like the other loaders; otherwise
		''' clears them. Slice offsets are set by LoadCalibrationDefinition for cuboids and slice
		''' values by RefreshBreakPoint3Values.
		''' </summary>
		Private Sub LoadBreakPoint3Definition(_Dataset As DataSet, ByRef PotArr As Controllo_tipo_potenziometro, potrow As DataRow, ElfOriented As Boolean)

			If potrow.Table.Columns.Contains("BreakPoint3_Label") Then

				'----------------------------------------------------------------------------------------
				PotArr.BreakPoint3_Exists = True
				PotArr.BreakPoint3_Label = CType(potrow.Item("BreakPoint3_Label"), String)
				PotArr.BreakPoint3_Format = CType(potrow.Item("BreakPoint3_Format"), String)
				PotArr.BreakPoint3_Signed = CBool(potrow.Item("Signed"))
				PotArr.BreakPoint3_ReferenceChannel.InitAsChannel(CType(potrow.Item("BreakPoint3_ReferenceChannel"), String), _Dataset, ElfOriented, ApplicationState.IsOnline)

				Dim dbt_FormulaID As String
				Dim dbt_FormulaDescriptor As String

				dbt_FormulaID = ""
				dbt_FormulaDescriptor = ""

				If potrow.Table.Columns.Contains("BreakPoint3_FormulaID") Then

					dbt_FormulaID = CType(potrow.Item("BreakPoint3_FormulaID"), String)

					If dbt_FormulaID <> "" Then

						dbt_FormulaDescriptor = ECTCalibrationMethods.GetFormulaDaFormulaID(dbt_FormulaID, _Dataset, CStr(potrow.Item("CalibrationTypeID")))

						If dbt_FormulaDescriptor = "" Then

							dbt_FormulaID = ""

						End If
					End If

				End If

				If dbt_FormulaID <> "" Then

					PotArr.BreakPoint3_ScalingOrFormula.FormulaID = dbt_FormulaID
					PotArr.BreakPoint3_ScalingOrFormula.Formula = dbt_FormulaDescriptor
					PotArr.FormulaBasedCalibrationScalings = True

				Else

					Dim sql2 As String
					sql2 = "(ID='" & CStr(potrow.Item("BreakPoint3_ScalingID")) & "')"
					Dim dbtsq() As DataRow = _Dataset.Tables("CalibrationScalings").Select(sql2)

					If dbtsq.Length > 0 Then

						PotArr.BreakPoint3_ScalingOrFormula.ScalingID = CStr(potrow.Item("BreakPoint3_ScalingID"))
						PotArr.BreakPoint3_ScalingOrFormula.LimitType = CInt(Val(CType(dbtsq(0).Item("LimitType"), String)))
						PotArr.BreakPoint3_ScalingOrFormula.LimitMode = CInt(Val(CType(dbtsq(0).Item("LimitMode"), String)))
						If PotArr.BreakPoint3_ScalingOrFormula.LimitType > 0 Then
							PotArr.LimitBasedCalibrationScalings = True
						Else
							PotArr.BreakPoint3_ScalingOrFormula.G1 = CType(dbtsq(0).Item("G1"), Double)
							PotArr.BreakPoint3_ScalingOrFormula.O1 = CType(dbtsq(0).Item("O1"), Double)
							PotArr.BreakPoint3_ScalingOrFormula.G2 = CType(dbtsq(0).Item("G2"), Double)
							PotArr.BreakPoint3_ScalingOrFormula.O2 = CType(dbtsq(0).Item("O2"), Double)
						End If
					End If

				End If

			Else

				PotArr.BreakPoint3_Exists = False
				PotArr.BreakPoint3_Label = ""
				PotArr.BreakPoint3_Format = ""
				PotArr.BreakPoint3_ReferenceChannel.InitAsChannel("", Nothing, False, False)
				PotArr.BreakPoint3_ScalingOrFormula.FormulaID = ""
				PotArr.BreakPoint3_ScalingOrFormula.ScalingID = ""
				PotArr.BreakPoint3_ScalingOrFormula.LimitType = 0
				PotArr.BreakPoint3_ScalingOrFormula.G1 = 0
				PotArr.BreakPoint3_ScalingOrFormula.O1 = 0
				PotArr.BreakPoint3_ScalingOrFormula.G2 = 0
				PotArr.BreakPoint3_ScalingOrFormula.O2 = 0

			End If

		End Sub


		''' <summary>
		''' Splits a script line into its double-quoted fields, stored trimmed in strs(row, 1..n),
		''' widening the second dimension as needed; rows start at 1. Following lines of Kind 3 are
		''' parsed into further rows, and only the first line is upper-cased. lineIndex ends on the
		''' last line consumed; going past maxIndex shows message 36 and returns with lineIndex one
		''' beyond it.
		''' </summary>
		Public Sub ParseQuotedFields(ByRef scriptLines() As ScriptLine, ByRef lineIndex As Integer, maxIndex As Integer, ByRef strs(,) As String)

			Dim answer As MsgBoxResult
			Dim rowIndex As Integer
			Dim field As String = ""
			Dim foundPos, endPos As Integer
			Dim lineText As String = ""

			ReDim strs(UBound(strs, 1), 0)

			lineText = UCase(scriptLines(lineIndex).Text)
nextLine:
			rowIndex = CShort(rowIndex + 1)
			Dim startPos As Integer = 1
			Dim fieldIndex As Integer = 0
			Do

				EstrapolaStringaFraDelimitatori(startPos, lineText, """", """", field, foundPos, endPos, False)
				If foundPos > 0 Then
					fieldIndex = CShort(fieldIndex + 1)
					If UBound(strs, 2) < fieldIndex Then ReDim Preserve strs(UBound(strs, 1), fieldIndex)
					strs(rowIndex, fieldIndex) = Trim(field)
					startPos = endPos + 2
				End If

			Loop While foundPos > 0

			lineIndex = lineIndex + 1

			If lineIndex > maxIndex Then
				answer = MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 36, New String() {Str(lineIndex)})
				Exit Sub
			End If

			lineText = scriptLines(lineIndex).Text
			If scriptLines(lineIndex).Kind = 3 Then
				GoTo nextLine
			End If
			lineIndex = lineIndex - 1

		End Sub

		''' <summary>
		''' Reads lines from the open file until one starts with "@" or "#" and returns True with
		''' that line in myString; empty and other lines are skipped. At end of file it returns
		''' False and myString holds the last line read, if any.
		''' </summary>
		Public Function ReadNextDataLine(ByRef fileNumber As Short, ByRef myString As String) As Boolean

			ReadNextDataLine = False
			Do
				If EOF(fileNumber) Then
					Exit Do
				End If
				myString = LineInput(fileNumber)
				If Len(myString) > 0 Then

					Select Case Left(myString, 1)
						Case "@", "#"
							ReadNextDataLine = True
							Exit Do
						Case Else
					End Select
				End If
			Loop

		End Function

		''' <summary>
		''' On a good last read, returns the channel's latest value and turns "no" markers into
		''' empty strings, which re-enables highlighting and makes the next HighlightCurrentCell
		''' call treat the reading as new. On a failed read with the form loaded, it marks the
		''' reference channel invalid, refreshes the status bar, clears the highlight and resets
		''' markers and last cell; channelValue is then left unchanged.
		''' </summary>
		Public Sub ReadReferenceChannel(CtrlWin As CtrlWinClass, potArr As Controllo_tipo_potenziometro, ByRef channelValue As Double, ByRef channel As OnTheFlyChannel)

			If channel.EsitoUltimaLettura Then

				channelValue = channel.GetUltimoValoreNumericoLetto()

				If potArr.lastdato1 = "no" Then potArr.lastdato1 = ""
				If potArr.lastdato2 = "no" Then potArr.lastdato2 = ""

			Else

				If ApplicationState.FormStates(CtrlWin.windowindex).Loaded Then

					FeatureFlags.SetReferenceChannelValid(False)

					MainForm.RefreshStatusBar()

					ClearCellHighlight(CtrlWin, potArr, potArr.MySideGrid, CtrlWin.windowindex, CtrlWin.ID)

					potArr.lastdato1 = "no"
					potArr.lastdato2 = "no"

					potArr.ultimaRigaModificata = 0
					potArr.ultimaColonnaModificata = 0

				End If

			End If

		End Sub

		''' <summary>
		''' Returns the byte at index from bufferArray when already loaded; otherwise reads it from
		''' the device at iniziotabella + index, storing it in bufferArray when
		''' VarReadRetrocompatibile is set. A failed read returns -1, which is why the result is
		''' Short and callers test for a negative value.
		''' </summary>
		Public Function ReadByteValue(formIndex As Short, sDeviceNameWithoutLabel As String, iniziotabella As ULong, index As Long, FilteredByteSize As Byte, alreadyloaded As Boolean, VarReadRetrocompatibile As Boolean, ByRef bufferArray() As Byte) As Short

			Dim readByte As Byte

			If alreadyloaded Then

				' retrieve from buffer already loaded
				ReadByteValue = bufferArray(CInt(index))

			Else

				If TryReadCanByte(sDeviceNameWithoutLabel, CType(iniziotabella + index, ULong), readByte) Then

					ReadByteValue = readByte

					If VarReadRetrocompatibile Then
						bufferArray(CInt(index)) = readByte

					End If

				Else

					ReadByteValue = -1

				End If

			End If

		End Function

		''' <summary>
		''' Forces a full reload of a control's calibration: clears the table start, the loaded flag
		''' and the wrong-password flag, then runs HandleCalibrationEdit, which loads the table and
		''' may prompt again because the start is 0. It then resets the control and, during a
		''' calibration session, re-applies the slider value for slider id 7. Nothing happens when
		''' the potentiometer is not found.
		''' </summary>
		Public Sub ResetPasswordState(windowform As Integer, CtrlWin As CtrlWinClass)

			SuperDebugPrint("reset password pot")
			Dim found As Boolean

			Dim potArrResult As Controllo_tipo_potenziometro
			potArrResult = ApplicationState.WindowHandlers(CtrlWin.windowindex).GetPotentiometer(CtrlWin.MyKeyInCollection, found)

			If found Then

				' reset password control
				potArrResult.iniziotabella = 0
				potArrResult.tabellaCollegatacaricataCorrettamente = False

				' DEV-ECT-1481
				CtrlWin.StoreMap_ECUOnLine_WrongOrMissingPassword = False


				Dim load_variable_from_ECU_memory_flag As Boolean
				load_variable_from_ECU_memory_flag = False

				Dim cc As Integer
				cc = 1100

				Dim sideGridShown As Boolean
				sideGridShown = False
				HandleCalibrationEdit(load_variable_from_ECU_memory_flag, CtrlWin, CShort(cc), False, sideGridShown)

				PotentiometerState.ResetControl(CtrlWin.windowindex, CtrlWin)

				If PotentiometerState.CalibrationSessionActive Then
					If CtrlWin.SliderID = 7 Then
						ApplicationState.WindowHandlers(CtrlWin.windowindex).UpdateSlider(CtrlWin, ApplicationState.WindowHandlers(CtrlWin.windowindex).GetSliderValue(CtrlWin))
					End If

				End If

			End If

		End Sub


		''' <summary>
		''' Shows message 33 with the device name; the answer is not used.
		''' </summary>
		Public Sub ShowWriteFailure(sDeviceNameWithoutLabel As String)

			Dim answer As MsgBoxResult

			answer = MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 33, New String() {sDeviceNameWithoutLabel})

		End Sub


		''' <summary>
		''' Splits value into one or two bytes at buffer positions 1 and 2. One byte keeps only
		''' value mod 256 (300 gives 44) and zeroes position 2. Two bytes place low and high byte by
		''' lsbFirst: 0x1234 gives 0x34, 0x12 when True and 0x12, 0x34 when False. A high part above
		''' 255 sets overflow and leaves both positions 0.
		''' </summary>
		Public Sub SplitWordToBytes(value As ULong, byteCount As Byte, ByRef buffer() As Byte, ByVal lsbFirst As Boolean, ByRef overflow As Boolean)

			overflow = False
			buffer(1) = 0
			buffer(2) = 0

			Dim modresult As ULong

			modresult = value Mod 256

			If byteCount = 1 Then

				buffer(1) = CType(modresult, Byte)
				buffer(2) = 0

			Else

				Dim m As Long = (value - modresult) / 256

				If m > 255 Then

					overflow = True

				Else

					Dim highByte As Long
					highByte = (value - modresult) / 256

					If Not lsbFirst Then

						buffer(1) = CType(highByte, Byte)
						buffer(2) = CType(modresult, Byte)

					Else
						buffer(1) = CType(modresult, Byte)
						buffer(2) = CType(highByte, Byte)
					End If

				End If

			End If

		End Sub


		''' <summary>
		''' Reads one byte at an absolute device address when online; the result array is 1-based.
		''' Offline, or when the read does not return exactly one byte, it returns False with
		''' readByte 0.
		''' </summary>
		Public Function TryReadCanByte(sDeviceNameWithoutLabel As String, StartAddressDaInserire As ULong, ByRef readByte As Byte) As Boolean

			If ApplicationState.IsOnline Then

				Dim analyzed As Boolean

				Dim bytesReadArray() As Byte

				ReDim bytesReadArray(-1)

				If MainForm.CommChannels(0).ECTCommObj.SCO_ReadCAN_versioni(ApplicationState.IsOnline, sDeviceNameWithoutLabel, StartAddressDaInserire, 1, bytesReadArray, analyzed) = 1 Then

					readByte = bytesReadArray(1)

					TryReadCanByte = True

				Else

					readByte = 0
					TryReadCanByte = False

				End If

			Else

				readByte = 0

				TryReadCanByte = False

			End If

		End Function

		''' <summary>
		''' Clears the listed fields of a RigaClass row to empty or zero; other fields keep their
		''' values.
		''' </summary>
		Public Sub ResetRowData(ByRef DbMisRiga As RigaClass)

			DbMisRiga.Assoluto = False
			DbMisRiga.VarName = ""
			DbMisRiga.TMP_PRO_DES_ParaDes0 = 0
			DbMisRiga.ParaDes1 = 0
			DbMisRiga.ParaDes2 = 0
			DbMisRiga.ParaDes3 = 0
			DbMisRiga.ParaDes4 = 0

			DbMisRiga.StatTabOFactoryName = ""

			DbMisRiga.MinEdit = 0
			DbMisRiga.MaxEdit = 0

			DbMisRiga.indice_correlato = 0

		End Sub


		''' <summary>
		''' Converts a raw value to engineering units with the control's custom gains and offsets,
		''' the byte width the comm object reports for this control, and the sign taken from its
		''' conversion type.
		''' </summary>
		Public Function ConvertRawToValue(ByRef CtrlWin As CtrlWinClass, ByRef ModifiedVarBytesValue As ULong, ByRef ModifiedVarValue As Double) As Double

			Dim NByteUsedInSingleValue As Integer
			NByteUsedInSingleValue = MainForm.CommChannels(0).ECTCommObj.NumeroByteFiltratoPerVarPotenziometro(CtrlWin, MainForm.CommChannels(0).ECTCommObj.DevIDVAR(CtrlWin.DbMisBasePuro_get()).ElfOriented)
			Return EvneZa.Bintoing_X(ModifiedVarBytesValue, CtrlWin.CustomG1, CtrlWin.CustomO1, CtrlWin.CustomG2, CtrlWin.CustomO2, NByteUsedInSingleValue, EvneZa.IsSigned(CtrlWin.CustomConversionANDType))

		End Function

		''' <summary>
		''' Asks the window handler of each loaded form to refresh its potentiometers.
		''' </summary>
		Public Sub RefreshAllPotentiometers()

			Dim windowform As Short

			For windowform = 0 To UBound(ApplicationState.FormStates, 1)

				If ApplicationState.FormStates(windowform).Loaded Then

					ApplicationState.WindowHandlers(windowform).RefreshPotentiometers()

				End If

			Next windowform

		End Sub


		''' <summary>
		''' For every updatable, table-bound potentiometer whose side grid is visible, clears the
		''' highlight and resets markers to "no" and row and column to 0, so the next good reading
		''' repaints from scratch.
		''' </summary>
		Public Sub ResetAllSideGrids()

			Dim windowform As Short
			Dim found As Boolean
			Dim control As CtrlWinClass

			For windowform = 0 To UBound(ApplicationState.FormStates, 1)

				If ApplicationState.FormStates(windowform).Loaded Then

					For Each control In ApplicationState.Controls
						If control.windowindex = windowform Then
							If control.CtrlAggiornabile Then
								Select Case control.tipo
									Case TipoControllo.Potenziometrico

										If PotentiometerState.IsTableBound(control) Then
											Dim potArrOne As Controllo_tipo_potenziometro = ApplicationState.WindowHandlers(control.windowindex).GetPotentiometer(control.MyKeyInCollection, found)

											If potArrOne.MySideGrid.Visible Then

												ClearCellHighlight(control, potArrOne, potArrOne.MySideGrid, windowform, control.ID)

												potArrOne.lastdato1 = "no"
												potArrOne.lastdato2 = "no"

												potArrOne.ultimaRigaModificata = 0
												potArrOne.ultimaColonnaModificata = 0

											End If

										End If

								End Select
							End If

						End If
					Next control

				End If

			Next windowform

		End Sub


		''' <summary>
		''' Periodic update over all loaded forms. Calibration arrays follow their BP1 (and BP2)
		''' reference channels on grid and charts; table-bound potentiometers read their reference
		''' channels, reload the grid when the nearest slice changed, and highlight the matching
		''' cell. On a failed or inactive reference the old highlight is restored and the form's
		''' markers set to "no"; chart symbols are cleared once, guarded by SymbolClearingStatus.
		''' channelValue, rowValue and colValue carry over from control to control within one pass.
		''' </summary>
		Public Sub UpdateAnimationCharts()

			Dim windowform As Short = 0
			Dim found As Boolean
			Dim gridId As Short = 0
			Dim channelValue As Double = 0
			Dim rowValue As Double
			Dim colValue As Double = 0
			Dim bp3Index As Integer
			Dim control As CtrlWinClass

			For windowform = 0 To UBound(ApplicationState.FormStates, 1)

				If ApplicationState.FormStates(windowform).Loaded Then

					For Each control In ApplicationState.Controls
						If control.windowindex = windowform Then
							If control.CtrlAggiornabile Then
								Select Case control.tipo


									Case TipoControllo.CalibrationArray_mono_ch

										Dim calArray As Controllo_tipo_CalibrationArray
										calArray = ApplicationState.WindowHandlers(control.windowindex).GetCalibrationArray(control.MyKeyInCollection, found)

										If ApplicationState.IsOnline And calArray.animation_referenceOK And calArray.animation_activeVar And calArray.animation_requested Then

											If ApplicationState.FormStates(windowform).ReferenceChannel_BP1.EsitoUltimaLettura Then
												calArray.AnalizzaCanaleAnimazione(ApplicationState.IsOnline, 1, ApplicationState.FormStates(windowform).ReferenceChannel_BP1, channelValue)
												rowValue = channelValue
												' Types 2, 4, 62 and 64 use the nearest-point grid
												' update, 7 and 67 the step variant; other types get
												' no grid update here.
												Select Case CInt(ApplicationState.FormStates(windowform).CalibrationArrayElementValuesDataRow.Item("Type"))
													Case 2, 4, 62, 64

														If ApplicationState.FormStates(windowform).LastDato1_Grid <> "no" Then
															calArray.aggiorna_breakpoint_attivo_in_Grid(rowValue, colValue)
														End If
													Case 7, 67
														If ApplicationState.FormStates(windowform).LastDato1_Grid <> "no" Then
															calArray.aggiorna_breakpoint_attivo_in_Grid_gradoni(rowValue, colValue)
														End If
												End Select

											Else

												calArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()
												ApplicationState.FormStates(windowform).LastDato1_Grid = "no"
												ApplicationState.FormStates(windowform).LastDato2_Grid = "no"
												ApplicationState.FormStates(windowform).Lastr_trovato = 0
												ApplicationState.FormStates(windowform).Lastc_trovato = 0

												If control.TwoDChartType > 0 Then
													If ApplicationState.FormStates(windowform).SymbolClearingStatus = False Then
														ApplicationState.FormStates(windowform).SymbolClearingStatus = True
														ApplicationState.FormStates(windowform).LastDato_Graph = "no"
														CType(calArray.StripGrafico.Labels.Item(1), Nevron.Chart.NContentPanel).Visible = False
														Try
															' The X-axis marker is moved to the form's axis
															' minimum minus 1000; a failure is only logged.
															CType(calArray.StripGrafico.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Item(0), Nevron.Chart.NValueAxisMarker).Value = ApplicationState.FormStates(windowform).AssexGraficoMin - 1000

														Catch ex As Exception
															SuperDebugPrint(ex.Message)
														End Try

														calArray.StripGrafico.Refresh()
													End If
												End If

												calArray.ChartVar_ValidAnimationPoint = False

											End If

										Else

											'NO BP1 ACTIVE FOR ANIMATION OR REFERENCE NOT OK
											If calArray.animation_activeVar Then

												calArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()

											End If
											ApplicationState.FormStates(windowform).LastDato1_Grid = "no"
											ApplicationState.FormStates(windowform).LastDato2_Grid = "no"
											ApplicationState.FormStates(windowform).Lastr_trovato = 0
											ApplicationState.FormStates(windowform).Lastc_trovato = 0

											If control.TwoDChartType > 0 Then
												If ApplicationState.FormStates(windowform).SymbolClearingStatus = False Then
													ApplicationState.FormStates(windowform).SymbolClearingStatus = True
													ApplicationState.FormStates(windowform).LastDato_Graph = "no"
													' These checks make sure the second label and the
													' X-axis marker exist before they are touched.
													If CType(calArray.StripGrafico.Labels, Nevron.Chart.NPanelDeck).Count = 2 Then
														If calArray.StripGrafico.Labels.Item(0).Text <> "" Then
															calArray.StripGrafico.Labels.Item(1).Text = ""
															CType(calArray.StripGrafico.Labels.Item(1), Nevron.Chart.NContentPanel).Visible = False
														End If
													End If
													Dim chart As Nevron.Chart.NChart = calArray.StripGrafico.Charts.Item(0)
													If CType(chart.Axes, Nevron.Chart.NChartElementCollection).Count > 2 Then
														If CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines, Nevron.Chart.NChartElementCollection).Count > 0 Then
															CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Item(0), Nevron.Chart.NValueAxisMarker).Value = ApplicationState.FormStates(windowform).AssexGraficoMin - 1000
														End If
													End If

													calArray.StripGrafico.Refresh()
												End If
											End If

										End If


									Case TipoControllo.CalibrationArray_bi_ch

										Dim calArray As Controllo_tipo_CalibrationArray
										calArray = ApplicationState.WindowHandlers(control.windowindex).GetCalibrationArray(control.MyKeyInCollection, found)

										If ApplicationState.IsOnline And calArray.animation_referenceOK And calArray.animation_activeVar And calArray.animation_requested Then

											If ApplicationState.FormStates(windowform).ReferenceChannel_BP1.EsitoUltimaLettura And ApplicationState.FormStates(windowform).ReferenceChannel_BP2.EsitoUltimaLettura Then

												calArray.AnalizzaCanaleAnimazione(ApplicationState.IsOnline, 1, ApplicationState.FormStates(windowform).ReferenceChannel_BP1, channelValue)

												rowValue = channelValue

												calArray.AnalizzaCanaleAnimazione(ApplicationState.IsOnline, 2, ApplicationState.FormStates(windowform).ReferenceChannel_BP2, channelValue)

												colValue = channelValue

												Select Case CInt(ApplicationState.FormStates(windowform).CalibrationArrayElementValuesDataRow.Item("Type"))
													Case 3, 5, 63, 65

														If ApplicationState.FormStates(windowform).LastDato1_Grid <> "no" And ApplicationState.FormStates(windowform).LastDato2_Grid <> "no" Then
															calArray.aggiorna_breakpoint_attivo_in_Grid(rowValue, colValue)

															' istruzioni per 3d

															If calArray.GetVisualizzazione3d() Then

																' The 3D chart is redrawn only when the pending row
																' or column values or breakpoints differ from those
																' shown, not on every tick.
																calArray.ChartVar_ValidAnimationPoint = True

																If calArray.ChartVar_animated_C_Val <> calArray.ChartVar_animated_pre_C_Val Or calArray.ChartVar_animated_R_Val <> calArray.ChartVar_animated_pre_R_Val Then

																	calArray.ChartVar_animated_C_Val = calArray.ChartVar_animated_pre_C_Val
																	calArray.ChartVar_animated_R_Val = calArray.ChartVar_animated_pre_R_Val
																	calArray.Chart3D_MostraValoriDeiBP()

																End If

																If calArray.ChartVar_animated_C_BP <> calArray.ChartVar_animated_pre_C_BP Or calArray.ChartVar_animated_R_BP <> calArray.ChartVar_animated_pre_R_BP Then

																	calArray.ChartVar_animated_C_BP = calArray.ChartVar_animated_pre_C_BP
																	calArray.ChartVar_animated_R_BP = calArray.ChartVar_animated_pre_R_BP
																	calArray.Chart3D_aggiorna_grafico3d(False)

																End If

															End If

														End If

													Case 8, 68

														If ApplicationState.FormStates(windowform).LastDato1_Grid <> "no" And ApplicationState.FormStates(windowform).LastDato2_Grid <> "no" Then
															calArray.aggiorna_breakpoint_attivo_in_Grid_gradoni(rowValue, colValue)
														End If

												End Select

											Else

												calArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()
												ApplicationState.FormStates(windowform).LastDato1_Grid = "no"
												ApplicationState.FormStates(windowform).LastDato2_Grid = "no"
												ApplicationState.FormStates(windowform).Lastr_trovato = 0
												ApplicationState.FormStates(windowform).Lastc_trovato = 0

												If control.TwoDChartType > 0 Then
													If ApplicationState.FormStates(windowform).SymbolClearingStatus = False Then
														ApplicationState.FormStates(windowform).SymbolClearingStatus = True
														ApplicationState.FormStates(windowform).LastDato_Graph = "no"
														CType(calArray.StripGrafico.Labels.Item(1), Nevron.Chart.NContentPanel).Visible = False
														Try
															CType(calArray.StripGrafico.Charts.Item(0).Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Item(0), Nevron.Chart.NValueAxisMarker).Value = ApplicationState.FormStates(windowform).AssexGraficoMin - 1000

														Catch ex As Exception
															SuperDebugPrint(ex.Message)
														End Try

														calArray.StripGrafico.Refresh()
													End If
												End If

												If calArray.GetVisualizzazione3d() Then
													If calArray.ChartVar_ValidAnimationPoint = True Then
														calArray.ChartVar_ValidAnimationPoint = False
														' Breakpoints reset to -1 and one redraw; the
														' ValidAnimationPoint check keeps this from
														' repeating on every tick.
														calArray.ChartVar_animated_C_BP = -1
														calArray.ChartVar_animated_R_BP = -1
														calArray.Chart3D_aggiorna_grafico3d(False)

													End If
												End If

											End If

										Else

											'NO BP1 ACTIVE FOR ANIMATION OR REFERENCE NOT OK

											If calArray.animation_activeVar Then

												calArray.ripristina_colore_ex_breakpoint_attivo_in_Grid()

											End If
											ApplicationState.FormStates(windowform).LastDato1_Grid = "no"
											ApplicationState.FormStates(windowform).LastDato2_Grid = "no"
											ApplicationState.FormStates(windowform).Lastr_trovato = 0
											ApplicationState.FormStates(windowform).Lastc_trovato = 0

											If control.TwoDChartType > 0 Then
												If ApplicationState.FormStates(windowform).SymbolClearingStatus = False Then
													ApplicationState.FormStates(windowform).SymbolClearingStatus = True
													ApplicationState.FormStates(windowform).LastDato_Graph = "no"
													If CType(calArray.StripGrafico.Labels, Nevron.Chart.NPanelDeck).Count = 2 Then
														If calArray.StripGrafico.Labels.Item(0).Text <> "" Then
															calArray.StripGrafico.Labels.Item(1).Text = ""
															CType(calArray.StripGrafico.Labels.Item(1), Nevron.Chart.NContentPanel).Visible = False
														End If
													End If
													Dim chart As Nevron.Chart.NChart = calArray.StripGrafico.Charts.Item(0)
													If CType(chart.Axes, Nevron.Chart.NChartElementCollection).Count > 2 Then
														If CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines, Nevron.Chart.NChartElementCollection).Count > 0 Then
															CType(chart.Axis(Nevron.Chart.StandardAxis.PrimaryX).ConstLines.Item(0), Nevron.Chart.NValueAxisMarker).Value = ApplicationState.FormStates(windowform).AssexGraficoMin - 1000
														End If
													End If

													calArray.StripGrafico.Refresh()
												End If
											End If

											If calArray.GetVisualizzazione3d() Then
												If calArray.ChartVar_ValidAnimationPoint = True Then
													calArray.ChartVar_ValidAnimationPoint = False
													calArray.ChartVar_animated_C_BP = -1
													calArray.ChartVar_animated_R_BP = -1
													calArray.Chart3D_aggiorna_grafico3d(False)

												End If
											End If

										End If

									Case TipoControllo.Potenziometrico

										If PotentiometerState.IsTableBound(control) Then

											Dim potArrOne As Controllo_tipo_potenziometro = ApplicationState.WindowHandlers(control.windowindex).GetPotentiometer(control.MyKeyInCollection, found)

											Select Case potArrOne.PotArrayType

												' One-axis tables read only the BP1 channel, so
												' colValue keeps whatever an earlier control in this
												' pass left in it.
												Case 2, 4, 62, 64

													ReadReferenceChannel(control, potArrOne, channelValue, potArrOne.BreakPoint1_ReferenceChannel)
													rowValue = channelValue

													If potArrOne.lastdato1 <> "no" Then
														If ApplicationState.FormStates(windowform).Loaded Then
															HighlightCurrentCell(control, potArrOne, potArrOne.MySideGrid, windowform, gridId, rowValue, colValue)

														End If
													End If

												Case 3, 5, 63, 65

													ReadReferenceChannel(control, potArrOne, channelValue, potArrOne.BreakPoint1_ReferenceChannel)
													rowValue = channelValue
													ReadReferenceChannel(control, potArrOne, channelValue, potArrOne.BreakPoint2_ReferenceChannel)

													colValue = channelValue
													' When the nearest slice changes, the grid is
													' reloaded for it and the result stored as the
													' loaded flag HandleCalibrationEdit checks; on
													' success tracking is reset and the side grid shown
													' if hidden.
													If potArrOne.BreakPoint3_Exists Then

														bp3Index = FindNearestBreakPoint3Index(control)
														If bp3Index <> potArrOne.bp_3d_corrente Then
															potArrOne.bp_3d_corrente = bp3Index
															potArrOne.tabellaCollegatacaricataCorrettamente = RefreshPotentiometerGrid(windowform, control, potArrOne, potArrOne.MySideGrid)

															If potArrOne.tabellaCollegatacaricataCorrettamente Then
																potArrOne.lastdato1 = "no"
																potArrOne.lastdato2 = "no"
																potArrOne.ultimaRigaModificata = 0
																potArrOne.ultimaColonnaModificata = 0

																If potArrOne.MySideGrid.Visible = False Then

																	ApplicationState.WindowHandlers(windowform).ShowSideGrid(True, control, -1, False, True, True)
																	ApplicationState.FormStates(windowform).update_controllo_da_vettore_DbDeviceDiverso_Azzeramento()

																End If
															End If

														End If

													End If

													If potArrOne.lastdato1 <> "no" And potArrOne.lastdato2 <> "no" Then

														If ApplicationState.FormStates(windowform).Loaded Then
															HighlightCurrentCell(control, potArrOne, potArrOne.MySideGrid, windowform, gridId, rowValue, colValue)
														End If

													End If

											End Select

										End If

								End Select

							End If

						End If
					Next control

				End If

			Next windowform

		End Sub

		''' <summary>
		''' True only when calibrations are valid for the dataset and exactly one CalibrationTypes
		''' row has the control's StoreDescriptorName as ID.
		''' </summary>
		Public Function HasValidCalibrationType(_Dataset As DataSet, CtrlWin As CtrlWinClass) As Boolean

			HasValidCalibrationType = False

			Dim lDeviceName As String

			lDeviceName = CtrlWin.StoreDescriptorName
			If ECTCalibrationMethods.CalibrazioniValide(_Dataset) Then
				If _Dataset.Tables.Contains("CalibrationTypes") Then
					Dim typeRows() As DataRow = _Dataset.Tables.Item("CalibrationTypes").Select("ID='" & lDeviceName & "'")
					If typeRows.Length = 1 Then
						HasValidCalibrationType = True
					End If
				End If
			End If

		End Function

		''' <summary>
		''' Fills G1..O2 for formula-based and limit-based scalings from values read from the
		''' device, at most once per potentiometer, since FormulaData and LimitsData record success.
		''' Formulas: reads the device macro dataset, gathers the formula variables, reads their
		''' values online and evaluates each axis formula. Limits: reads a 31-entry limit array
		''' online and applies ApplyLimitScaling to every scaling with LimitType above 0. A failed
		''' read leaves its flag False, so the next call tries again.
		''' </summary>
		Public Sub LoadFormulaAndLimits(ownerForm As Form, CtrlWin As CtrlWinClass, ByRef potArr As Controllo_tipo_potenziometro)

			Dim macroLoaded As Boolean
			Dim use0 As Double
			Dim use1 As Double

			If potArr.FormulaBasedCalibrationScalings And Not potArr.FormulaData Then

				Dim formulaVariables As New Dictionary(Of String, CalibrationValueStructureAndContent)
				Dim deviceIndex As Integer
				Dim deviceDataset As DataSet
				deviceIndex = MainForm.DeviceTable.GetDevice_Index(CtrlWin.DbMisCompleto_get())
				deviceDataset = New DataSet()

				If MainForm.DeviceTable.MyReadXML_device_MACRO(ownerForm _
														, MainForm.RemoteDeviceManager _
														, deviceDataset _
														, deviceIndex, macroLoaded, 0, False, False, 0, 0, True, False, False, False) Then

					EvneZa.RicavaVariabiliFormule(deviceDataset, formulaVariables, Trim(CtrlWin.StoreDescriptorName))

					Dim limitsReader As New ECTLimitsClass(MainForm.CommChannels(0).ECTCommObj _
														, MainForm.DeviceTable _
														, MainForm.RemoteDeviceManager _
														, MainForm.PasswordManager _
														, MainForm.MessageTexts _
														, ApplicationState.MessageLanguage)

					If limitsReader.leggi_valori_formula_on_line(CType(MainForm.StoreForm, Form).Text _
																 , CommandSender.GetSessionKey() _
																 , ownerForm _
																 , MainForm.RemoteDeviceManager _
																 , CtrlWin.DbMisCompleto_get() _
																 , Trim(CtrlWin.StoreDescriptorName) _
																 , 1 _
																 , formulaVariables) Then

						If potArr.DataRow_Var_ScalingOrFormula.FormulaID <> "" Then

							' Every formula, axis ones included, is evaluated with the data row's
							' width and sign.
							EvneZa.GetFormulaScaling(potArr.DataRow_Var_ScalingOrFormula.Formula,
											  formulaVariables,
											  potArr.NByteSingleValue,
											  potArr.DataRow_Signed,
											  use0, use1,
											  potArr.DataRow_Var_ScalingOrFormula.G1,
											  potArr.DataRow_Var_ScalingOrFormula.O1,
											  potArr.DataRow_Var_ScalingOrFormula.G2,
											  potArr.DataRow_Var_ScalingOrFormula.O2)

						End If


						If potArr.BreakPoint1_ScalingOrFormula.FormulaID <> "" Then

							EvneZa.GetFormulaScaling(potArr.BreakPoint1_ScalingOrFormula.Formula,
										  formulaVariables,
									potArr.NByteSingleValue,
									potArr.DataRow_Signed,
									   use0, use1,
									  potArr.BreakPoint1_ScalingOrFormula.G1,
									  potArr.BreakPoint1_ScalingOrFormula.O1,
									  potArr.BreakPoint1_ScalingOrFormula.G2,
									  potArr.BreakPoint1_ScalingOrFormula.O2)

						End If

						If potArr.BreakPoint2_Exists And potArr.BreakPoint2_ScalingOrFormula.FormulaID <> "" Then

							EvneZa.GetFormulaScaling(potArr.BreakPoint2_ScalingOrFormula.Formula,
										  formulaVariables,
									potArr.NByteSingleValue,
									potArr.DataRow_Signed,
									   use0, use1,
									  potArr.BreakPoint2_ScalingOrFormula.G1,
									  potArr.BreakPoint2_ScalingOrFormula.O1,
									  potArr.BreakPoint2_ScalingOrFormula.G2,
									  potArr.BreakPoint2_ScalingOrFormula.O2)
						End If

						If potArr.BreakPoint3_Exists And potArr.BreakPoint3_ScalingOrFormula.FormulaID <> "" Then

							EvneZa.GetFormulaScaling(potArr.BreakPoint3_ScalingOrFormula.Formula,
										  formulaVariables,
								  potArr.NByteSingleValue,
								  potArr.DataRow_Signed,
									 use0, use1,
									  potArr.BreakPoint3_ScalingOrFormula.G1,
									  potArr.BreakPoint3_ScalingOrFormula.O1,
									  potArr.BreakPoint3_ScalingOrFormula.G2,
									  potArr.BreakPoint3_ScalingOrFormula.O2)

						End If

						potArr.FormulaData = True

					End If

					limitsReader.Dispose()

				End If

				deviceDataset.Dispose()

			End If

			''' validate limit step
			If potArr.LimitBasedCalibrationScalings And Not potArr.LimitsData Then

				Dim limitsReader As New ECTLimitsClass(MainForm.CommChannels(0).ECTCommObj _
													, MainForm.DeviceTable _
													, MainForm.RemoteDeviceManager _
													, MainForm.PasswordManager _
													, MainForm.MessageTexts _
													, ApplicationState.MessageLanguage)
				Dim limitValues() As Double
				ReDim limitValues(30)

				If limitsReader.leggi_limiti_on_line(CType(MainForm.StoreForm, Form).Text _
												   , CommandSender.GetSessionKey() _
															 , ownerForm _
															 , MainForm.RemoteDeviceManager _
															 , CtrlWin.DbMisCompleto_get() _
															 , Trim(CtrlWin.StoreDescriptorName) _
															 , 1 _
															 , limitValues) Then


					If potArr.DataRow_Var_ScalingOrFormula.LimitType > 0 Then
						' Stops at the first scaling that ApplyLimitScaling rejects, leaving
						' LimitsData False; scalings applied before it keep their new values.
						If Not ApplyLimitScaling(potArr.DataRow_Var_ScalingOrFormula, limitValues) Then
							GoTo accd
						End If
					End If

					If potArr.BreakPoint1_ScalingOrFormula.LimitType > 0 Then
						If Not ApplyLimitScaling(potArr.BreakPoint1_ScalingOrFormula, limitValues) Then
							GoTo accd
						End If
					End If


					If potArr.BreakPoint2_Exists Then
						If potArr.BreakPoint2_ScalingOrFormula.LimitType > 0 Then
							If Not ApplyLimitScaling(potArr.BreakPoint2_ScalingOrFormula, limitValues) Then
								GoTo accd
							End If
						End If
					End If


					If potArr.BreakPoint3_Exists Then
						If potArr.BreakPoint3_ScalingOrFormula.LimitType > 0 Then
							If Not ApplyLimitScaling(potArr.BreakPoint3_ScalingOrFormula, limitValues) Then
								GoTo accd
							End If
						End If
					End If

					potArr.LimitsData = True

				End If
accd:
				limitsReader.Dispose()

			End If

		End Sub

		''' <summary>
		''' Builds a linear scaling from two device limits at limitValues(LimitType) and
		''' limitValues(LimitType + 10): G1 is their difference over 256; O1 is 0 for mode 1, -128
		''' times G1 for mode 2, otherwise the second limit; G2 is 0 and O2 is 1. Limits 100 and 20
		''' give G1 0.3125 and, in mode 3, O1 20. With 31 entries LimitType must stay within 1..20.
		''' </summary>
		Public Function ApplyLimitScaling(ByRef scaling As DtbScalingOrFormula, limitValues() As Double) As Boolean

			ApplyLimitScaling = False
			scaling.G1 = (limitValues(scaling.LimitType) - limitValues(scaling.LimitType + 10)) / 256

			If scaling.LimitMode = 1 Then

				scaling.O1 = 0

			Else
				If scaling.LimitMode = 2 Then

					scaling.O1 = -(scaling.G1 * 128)

				Else

					scaling.O1 = limitValues(scaling.LimitType + 10)

				End If

			End If

			scaling.G2 = 0
			scaling.O2 = 1

			ApplyLimitScaling = True

		End Function

		''' <summary>
		''' Combines 1-based bytes into an integer. With lsbmsb the byte at the highest index is
		''' most significant; without it position 1 is. Bytes (0x34, 0x12) give 0x1234 with lsbmsb
		''' and 0x3412 without.
		''' </summary>
		Public Function AssembleBytesToLong(valueBytes As Byte(), bytesArraylength As Integer, lsbmsb As Boolean) As Long

			If lsbmsb Then

				For idx As Integer = bytesArraylength To 2 Step -1
					AssembleBytesToLong += valueBytes(idx)
					AssembleBytesToLong *= 256
				Next
				AssembleBytesToLong += valueBytes(1)

			Else

				For idx As Integer = 1 To bytesArraylength - 1
					AssembleBytesToLong += valueBytes(idx)
					AssembleBytesToLong *= 256
				Next
				AssembleBytesToLong += valueBytes(bytesArraylength)

			End If

		End Function

		''' <summary>
		''' True when two different potentiometer controls share the same full device name, compared
		''' without case, and the same variable address per SameVariableAddress. Exit For leaves
		''' only the inner loop; the outer loop keeps scanning, but the result stays True.
		''' </summary>
		Public Function HasDuplicateTableEntry() As Boolean

			Dim control As CtrlWinClass

			'
			' Lock for too many potentiometer settings using the same variable address and filename
			'
			HasDuplicateTableEntry = False


			For Each control In ApplicationState.Controls

				Dim other As CtrlWinClass

				If control.tipo = TipoControllo.Potenziometrico Then
					For Each other In ApplicationState.Controls
						If other.MyKeyInCollection <> control.MyKeyInCollection Then
							If other.tipo = control.tipo And other.DbMisCompleto_get().ToUpper() = control.DbMisCompleto_get().ToUpper() And SameVariableAddress(other.VarAddressAndSize, control.VarAddressAndSize) Then

								HasDuplicateTableEntry = True
								Exit For

							End If
						End If
					Next other

				End If
			Next control
		End Function


		''' <summary>
		''' Addresses match only when both sources have the same type and then the same absolute
		''' address, static table index or factory name; any other type never matches.
		''' </summary>
		Public Function SameVariableAddress(first As MyVarAddressAndSize, second As MyVarAddressAndSize) As Boolean

			SameVariableAddress = False

			If first.VarSource.Type = second.VarSource.Type Then

				Select Case first.VarSource.Type

					Case ECTConst.AddressType.Absolute

						If first.VarSource.FullAddressProperty(ApplicationState.IsOnline).ReadOnlyAddressValue = second.VarSource.FullAddressProperty(ApplicationState.IsOnline).ReadOnlyAddressValue Then
							SameVariableAddress = True
						End If

					Case ECTConst.AddressType.FileOffset

						If first.VarSource.StaticTableIndex = second.VarSource.StaticTableIndex Then
							SameVariableAddress = True
						End If

					Case ECTConst.AddressType.FactoryName

						If first.VarSource.FactoryName = second.VarSource.FactoryName Then
							SameVariableAddress = True
						End If

				End Select

			End If

		End Function

		''' <summary>
		''' Reports whether a loaded form holds any potentiometer control and whether at least one
		''' is table-bound, updatable, last read successfully, store-enabled, visible and not
		''' read-only. Scanning stops at the first writable one, and anyPotentiometer is then True
		''' as well.
		''' </summary>
		Public Sub CheckPotentiometerState(ByRef anyPotentiometer As Boolean, ByRef writablePotentiometer As Boolean)

			anyPotentiometer = False
			writablePotentiometer = False

			Dim x As Integer
			Dim found As Boolean
			Dim control As CtrlWinClass

			For x = 0 To UBound(ApplicationState.FormStates, 1)

				If ApplicationState.FormStates(x).Loaded Then

					For Each control In ApplicationState.Controls

						If control.windowindex = x Then
							Select Case control.tipo

								Case TipoControllo.Potenziometrico

									anyPotentiometer = True

									If PotentiometerState.IsTableBound(control) And control.CtrlAggiornabile And control.RisultatoUltimaLettura And control.StoreToCalibration1Enable And control.StoreMapVisibility Then

										Dim potArr As Controllo_tipo_potenziometro
										potArr = ApplicationState.WindowHandlers(control.windowindex).GetPotentiometer(control.MyKeyInCollection, found)
										If Not potArr.ReadOnlyCalibration Then

											writablePotentiometer = True
											Exit For

										End If

									End If

							End Select
						End If

					Next control

				End If

				If writablePotentiometer Then
					Exit For
				End If

			Next x

		End Sub

		''' <summary>
		''' When a potentiometer's StoreDescriptorName has no matching CalibrationTypes ID, it is
		''' replaced by the single potentiometer-category type if exactly one exists (message 37),
		''' or cleared otherwise (message 38); either way the form is marked as modified. Nothing
		''' changes when the name is empty or already matches.
		''' </summary>
		Public Sub ResolveCalibrationType(windowform As Integer, _Dataset As DataSet, ByRef CtrlWin As CtrlWinClass)

			If CtrlWin.tipo = TipoControllo.Potenziometrico And CtrlWin.StoreDescriptorName <> "" Then

				If _Dataset.Tables.Contains("CalibrationTypes") Then

					Dim typeRows() As DataRow = _Dataset.Tables.Item("CalibrationTypes").Select("ID='" & CtrlWin.StoreDescriptorName & "'")

					If typeRows.Length = 0 Then
						typeRows = _Dataset.Tables.Item("CalibrationTypes").Select("Category=" & CType(CalibrationTypesCategory.Potentiometer, String))
						If typeRows.Length = 1 Then
							Dim answer As MsgBoxResult
							Dim messageArgs(2) As String
							messageArgs(0) = CtrlWin.StoreDescriptorName.Trim
							messageArgs(1) = CtrlWin.CustomTitle.Trim & " (" & CtrlWin.CustomDescription.Trim & ")"
							messageArgs(2) = CType(typeRows(0).Item("ID"), String).Trim
							answer = MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 37, messageArgs)
							CtrlWin.StoreDescriptorName = CType(typeRows(0).Item("ID"), String)
							ApplicationState.FormStates(windowform).StatoDatiModificati = True
						Else
							Dim answer As MsgBoxResult
							Dim messageArgs(1) As String
							messageArgs(0) = CtrlWin.StoreDescriptorName.Trim
							messageArgs(1) = CtrlWin.CustomTitle.Trim & " (" & CtrlWin.CustomDescription.Trim & ")"
							answer = MessageBoxHelper.ShowMessage(MainForm.MainWindow, MainForm.MessageCaption, MainForm.MessageTexts, ApplicationState.MessageLanguage, MsgBoxStyle.OkOnly, 38, messageArgs)
							CtrlWin.StoreDescriptorName = ""
							ApplicationState.FormStates(windowform).StatoDatiModificati = True
						End If
					End If

				End If

			End If

		End Sub

	End Module

End Namespace
