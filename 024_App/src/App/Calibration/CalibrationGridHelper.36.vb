' Helpers for the calibration grid editor: copying a calibration object's grid into another
' calibration's grid or onto the clipboard as tab-separated text, updating the vector toolbar and
' corner-cell colour, setting every object's GiaLetto flag, showing grid values with interval
' tooltips on axis cells, parsing numbers out of cell text, and reading an object's raw bytes with
' the device byte order. Calibrations and CalibrationMenus share one calibration index, and the
' object descriptor's breakpoint counts set each grid's extents. ExportTable sets shared flags
' before opening the export dialog and reads ExportFormat after the dialog closes.
Imports CalneZa
Imports AppState.CalibrationGlobals

Namespace App.Calibration
Partial Module CalibrationGridHelper
	'############################################################################################################

	Public TargetColumnsCompatible As Boolean
	'############################################################################################################

	Public Sub ExportTable(ByVal calibIndex As Integer)
		Dim OGG As CalneZa.OggettoDescrittoreClass = Nothing
		Dim OGG2 As CalneZa.OggettoDescrittoreClass = Nothing
		Dim m As Integer, n As Integer, indice_oggetto As Integer
		Dim num_col As Integer, num_Righe As Integer
		Dim num_col2 As Integer = Nothing
		Dim num_righe2 As Integer = Nothing
		' OGG is the source calibration's selected object. Each breakpoint count plus one gives a
		' loop bound, because grid index 0 holds the axis cells and data cells sit at indices 1 to
		' the count, reached below as m-1 and n-1.
		indice_oggetto = Calibrations(calibIndex).indice_oggetto
		OGG = Calibrations(calibIndex).OGGETTI_ARRAY(indice_oggetto)
		num_col = OGG.Bp2Count + 1
		num_Righe = OGG.Bp1Count + 1
		' This flag is set here and cleared only at the method's last line, so it stays set across
		' every dialog outcome and both export paths.
		Calibrations(calibIndex).selchange_proibito = True
		'attribuisco le flag che informano se è possibile o meno copiare il grid alle variabili globali

		AllowReorder = Not OGG.Equispaziato And Not OGG.ArrayConAssiCondivisi And Not OGG.BpVirtuali

		' The four flags start from the source object alone. Rows need breakpoints that are not
		' equispaced, not shared and not virtual. Columns also need tipondim 2 and an object that
		' is not itself a shared axis. Block copy is allowed for anything except a shared axis.
		AllowResize = OGG.tipondim = 2 And Not OGG.Equispaziato And Not OGG.ArrayConAssiCondivisi And Not OGG.AsseCondiviso And Not OGG.BpVirtuali
		CanExportRows = AllowReorder
		CanExportColumns = AllowResize
		AllowSort = Not OGG.AsseCondiviso
		CanExportBlock = AllowSort
		'in caso si desideri incollare il valore
		'del grid alle target devo determinare quali sono le 
		'target compatibili con l'originale
		Dim TargetForExportTMP As Integer
		TargetForExportTMP = Calibrations(calibIndex).TargetForExport
		Dim indice_oggettoTMP As Integer = Nothing
		' A TargetForExport of -1 means there is no target calibration. Only the clipboard path
		' can then produce output, and IsPrinting is False.
		If TargetForExportTMP > -1 Then
			CalibrationEditor2.CalibrationFormHelper.SaveGridSelection(TargetForExportTMP)
			indice_oggettoTMP = Calibrations(TargetForExportTMP).indice_oggetto
			OGG2 = Calibrations(TargetForExportTMP).OGGETTI_ARRAY(indice_oggettoTMP)
			num_col2 = OGG2.Bp2Count + 1
			num_righe2 = OGG2.Bp1Count + 1
			Calibrations(TargetForExportTMP).selchange_proibito = True
			' Each source flag is ANDed with the same test on the target object, and a failure
			' clears only the matching Can... flag. For example, a tipondim 1 target still allows
			' row and block copying but never columns.
			HasChanges = AllowReorder And Not OGG2.Equispaziato And Not OGG2.ArrayConAssiCondivisi And Not OGG2.BpVirtuali
			If Not HasChanges Then CanExportRows = False
			TargetColumnsCompatible = AllowResize And OGG2.tipondim = 2 And Not OGG2.Equispaziato And Not OGG2.ArrayConAssiCondivisi And Not OGG2.BpVirtuali
			If Not TargetColumnsCompatible Then CanExportColumns = False
			IsReady = AllowSort And Not OGG2.AsseCondiviso
			If Not IsReady Then CanExportBlock = False

			''incollo se: 1) È stato selezionato un Vettore
			'incollo se: 2) il vincolo fra 2 oggetti
			'(uno selezionato e uno in memoria) è soddisfatto.
			IsPrinting = Calibrations(TargetForExportTMP).Vettoreflag And (HasChanges Or TargetColumnsCompatible Or IsReady) And (OGG.AsseCondiviso = OGG2.AsseCondiviso)
		Else
			IsPrinting = False
		End If

		' VarName of riga(3) and riga(4) is stored in shared text fields before the modal dialog
		' opens over MainWindow. Any result other than Cancel goes on to export.
		LastFilterText = OGG.riga(3).VarName
		LastSearchText = OGG.riga(4).VarName

		If My.Forms.frmExport.ShowDialog(My.Forms.MainWindow) <> DialogResult.Cancel Then
			Dim indice_righe As Integer, indice_colonne As Integer

			' ExportFormat, read after the dialog closes, chooses between writing straight into
			' the target grid (0) and building clipboard text (any other value).
			If ExportFormat = 0 Then
				If TargetForExportTMP > -1 Then
					''incollo se: 1) È stato selezionato un Vettore
					''Or
					''incollo se: 2) il vincolo fra 2 oggetti
					''(uno selezionato e uno in memoria) è soddisfatto.
					If OGG.AsseCondiviso Then
						If CanExportRows Then
							' Target cells are aligned to the source from the end. With num_Righe
							' 4 and num_righe2 6, m = 6,5,4,3,2 reads source 4,3,2,2,2, because
							' indices below 2 are clamped. Surplus leading target cells therefore
							' repeat the first data cell.
							For m = num_righe2 To 2 Step -1
								indice_colonne = num_Righe - (num_righe2 - m)
								If indice_colonne < 2 Then indice_colonne = 2
								' For a shared axis, only index 1 of the first grid coordinate is
								' copied, one cell per position along the second coordinate.
								CalibrationMenus(TargetForExportTMP).Grid_Filter.SetCelltext(1, m - 1, CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(1, indice_colonne - 1), "")
							Next m
						End If
					ElseIf OGG.ArrayConAssiCondivisi Then
						If CanExportBlock Then
							'' per sviluppi successivo: qui si può essere più fini:
							'in caso di array a assi condivisi è possbile essere + tolleranti 
							'(mediante chiamate a funzione vettore_compatibile_per_COPIA_e_INCOLLA)
							'rispetto ad assi singoli.
							'In questo caso però vengono inclusi anche tipondim=1.
							For n = num_col2 To 2 Step -1
								' Both coordinates use the same end-aligned, clamped mapping, so
								' the last target cell in each direction receives the last source
								' cell.
								indice_righe = num_col - (num_col2 - n)
								If indice_righe < 2 Then indice_righe = 2
								For m = num_righe2 To 2 Step -1
									indice_colonne = num_Righe - (num_righe2 - m)
									If indice_colonne < 2 Then indice_colonne = 2
									CalibrationMenus(TargetForExportTMP).Grid_Filter.SetCelltext(n - 1, m - 1, CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(indice_righe - 1, indice_colonne - 1), "")
								Next
							Next
						End If
					Else
						' Axis cells are written only when the target's breakpoints are neither
						' equispaced nor virtual. Index 0 of the first coordinate is one axis and
						' index 0 of the second coordinate is the other.
						If Not OGG2.Equispaziato And Not OGG2.BpVirtuali Then
							If OGG.tipondim = 1 And CanExportRows Or OGG.tipondim = 2 And CanExportRows Then
								For m = num_righe2 To 2 Step -1
									indice_colonne = num_Righe - (num_righe2 - m)
									If indice_colonne < 2 Then indice_colonne = 2
									CalibrationMenus(TargetForExportTMP).Grid_Filter.SetCelltext(0, m - 1, CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(0, indice_colonne - 1), "")
								Next
							End If
							If OGG.tipondim = 2 And CanExportColumns Then
								For n = num_col2 To 2 Step -1
									indice_righe = num_col - (num_col2 - n)
									If indice_righe < 2 Then indice_righe = 2
									CalibrationMenus(TargetForExportTMP).Grid_Filter.SetCelltext(n - 1, 0, CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(indice_righe - 1, 0), "")
								Next n
							End If
						End If
						' The data block is copied regardless of the axis test above, using the
						' same alignment as the axis cells.
						If CanExportBlock Then
							For n = num_col2 To 2 Step -1
								indice_righe = num_col - (num_col2 - n)
								If indice_righe < 2 Then indice_righe = 2
								For m = num_righe2 To 2 Step -1
									indice_colonne = num_Righe - (num_righe2 - m)
									If indice_colonne < 2 Then indice_colonne = 2
									CalibrationMenus(TargetForExportTMP).Grid_Filter.SetCelltext(n - 1, m - 1, CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(indice_righe - 1, indice_colonne - 1), "")
								Next m
							Next n
						End If
					End If
				End If
			Else
				''' comando copia in clipboard, dlg elementi modificabili tramite form
				Dim stringaCellTMP As String = ""
				' In the shared-axis text, every cell is followed by a tab, including the last
				' one, and no line break is added.
				If OGG.AsseCondiviso Then
					If CanExportRows Then
						For m = 2 To num_Righe
							stringaCellTMP = stringaCellTMP & CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(1, m - 1)
							stringaCellTMP = stringaCellTMP & vbTab
						Next m
					End If
				ElseIf OGG.ArrayConAssiCondivisi Then
					If CanExportBlock Then
						' Block text has one line per first-coordinate index. Cells are
						' tab-separated with no trailing tab, and each line ends in CRLF.
						For n = 2 To num_col
							For m = 2 To num_Righe
								stringaCellTMP = stringaCellTMP & CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(n - 1, m - 1)
								If m < num_Righe Then
									stringaCellTMP = stringaCellTMP & vbTab
								End If
							Next
							stringaCellTMP = stringaCellTMP & vbCrLf
						Next
					End If
				Else
					Dim bConsentitoIncollaAsseY0 As Boolean
					' The axis header line is written whenever rows may be exported. When the
					' other axis is included as well, the line opens with a tab so the corner
					' stays empty. With all flags on and a 2 by 1 grid, the text reads tab X1 tab
					' X2 CRLF, then Y1 tab D11 tab D12 CRLF.
					bConsentitoIncollaAsseY0 = OGG.tipondim = 1 And CanExportRows Or OGG.tipondim = 2 And CanExportRows
					Dim nSiDeveIncollare_l_AsseY As Boolean
					nSiDeveIncollare_l_AsseY = (OGG.tipondim = 2 And CanExportColumns)
					If bConsentitoIncollaAsseY0 Then
						If nSiDeveIncollare_l_AsseY Then
							stringaCellTMP = stringaCellTMP & vbTab
						End If
						For m = 2 To num_Righe
							stringaCellTMP = stringaCellTMP & CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(0, m - 1)
							If m < num_Righe Then
								stringaCellTMP = stringaCellTMP & vbTab
							End If
						Next m
						stringaCellTMP = stringaCellTMP & vbCrLf
					End If

					For n = 2 To num_col
						If nSiDeveIncollare_l_AsseY Then
							stringaCellTMP = stringaCellTMP & CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(n - 1, 0)
							stringaCellTMP = stringaCellTMP & vbTab
						End If

						' Each line still gets its CRLF when CanExportBlock is False, so an
						' axis-only export lists the second axis one value per line.
						If CanExportBlock Then
							For m = 2 To num_Righe
								stringaCellTMP = stringaCellTMP & CalibrationMenus(calibIndex).Grid_Filter.GetCelltext(n - 1, m - 1)
								If m < num_Righe Then
									stringaCellTMP = stringaCellTMP & vbTab
								End If
							Next m
						End If
						stringaCellTMP = stringaCellTMP & vbCrLf
					Next n

				End If
				' The finished text goes through SostituisciStringa with "." and
				' SeparatoreDecimali before it reaches the clipboard.
				SostituisciStringa(stringaCellTMP, ".", SeparatoreDecimali)
				' Clipboard.SetText rejects an empty string. The text is empty when no flag
				' allowed anything to be exported.
				If stringaCellTMP <> "" Then
					Clipboard.SetText(stringaCellTMP, TextDataFormat.Text)
				End If
			End If
		End If
		' The target's grid values and object are refreshed whenever a target exists, even after
		' Cancel or on the clipboard path.
		If TargetForExportTMP > -1 Then
			UpdateGridValues(TargetForExportTMP)
			CalibrationEditor2.CalibrationFormHelper.ApplyObjectChange(TargetForExportTMP, indice_oggettoTMP, True)
		End If
		RefreshSelectionWithoutEvents(calibIndex)
		Calibrations(calibIndex).selchange_proibito = False
	End Sub
	'############################################################################################################

	Public Sub UpdateToolbarState(ByVal calibIndex As Integer, ByVal objectIndex As Integer)
		Dim Valori_Assegnati As Boolean
		Valori_Assegnati = False
		' The visibility of BUTTON08 and BUTTON09 comes from the ColumnEnabledFlags entry for the
		' table type, while their enabled state is decided below.
		CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON08"), ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))
		CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON09"), ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))

		' With valid vector dimensions, cell (0,0) takes COLORE_VALORI and both buttons are
		' disabled. Otherwise the cell takes COLORE_MODIFICHE_G and the buttons follow the
		' table-type flag. Valori_Assegnati records whether the stored colour actually changed, so
		' the grid background is repainted only then.
		If AreVectorDimensionsValid(calibIndex, objectIndex) Then
			If CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calibIndex, 0, 0) <> CalneZa.ECTConst.COLORE_VALORI Then
				CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calibIndex, 0, 0) = CalneZa.ECTConst.COLORE_VALORI
				Valori_Assegnati = True
			End If
			CalibrationMenus(calibIndex).SetToolbarItemEnable(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON08"), False)
			CalibrationMenus(calibIndex).SetToolbarItemEnable(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON09"), False)
		Else
			If CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calibIndex, 0, 0) <> CalneZa.ECTConst.COLORE_MODIFICHE_G Then
				CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calibIndex, 0, 0) = CalneZa.ECTConst.COLORE_MODIFICHE_G
				Valori_Assegnati = True
			End If
			CalibrationMenus(calibIndex).SetToolbarItemEnable(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON08"), ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))
			CalibrationMenus(calibIndex).SetToolbarItemEnable(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON09"), ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))

		End If
		' The separator shows when any of BUTTON08, BUTTON09, BUTTON23 or BUTTON24 is visible.
		CalibrationMenus(calibIndex).ToolStripVettore.Items("SEPARATOREMODIFICHE").Visible = CalibrationMenus(calibIndex).GetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON08")) Or CalibrationMenus(calibIndex).GetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON09")) Or
			CalibrationMenus(calibIndex).GetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON23")) Or CalibrationMenus(calibIndex).GetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON24"))
		' BUTTON24 is shown and enabled only when MemoDatiPrimaDellaConfermaValidi is True and the
		' table type's ColumnEnabledFlags entry is True.
		CalibrationMenus(calibIndex).SetToolbarItemVisibility(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON24"), CalibrationMenus(calibIndex).MemoDatiPrimaDellaConfermaValidi And ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))
		CalibrationMenus(calibIndex).SetToolbarItemEnable(CalibrationMenus(calibIndex).ToolStripVettore.Items("BUTTON24"), CalibrationMenus(calibIndex).MemoDatiPrimaDellaConfermaValidi And ColumnEnabledFlags(Calibrations(calibIndex).BasicCalibrationInfo.TabelType))
		If Valori_Assegnati Then CalibrationMenus(calibIndex).Grid_Filter.SetFilteredCellBackColor(0, 0, CalibrationEditor.ApplicationModule.VectorView.Vettore_colori(calibIndex, 0, 0))
		MainMenuUi.MainMenuManager.UpdateReferenceMenus(calibIndex)
	End Sub
	'############################################################################################################

	Public Sub MarkAllObjectsRead(ByVal calibIndex As Integer)
		Dim i As Integer
		Dim num_oggetti As Integer
		' OGGETTI_ARRAY is walked from 1 to num_oggetti, so index 0 is never touched and a count
		' of 0 changes nothing.
		num_oggetti = Calibrations(calibIndex).num_oggetti
		For i = 1 To num_oggetti
			Calibrations(calibIndex).OGGETTI_ARRAY(i).GiaLetto = True
		Next
	End Sub
	'############################################################################################################
	Public Sub MarkAllObjectsUnread(ByVal calibIndex As Integer)
		Dim i As Integer
		Dim num_oggetti As Integer
		' This uses the same 1-based range as MarkAllObjectsRead and only clears GiaLetto.
		num_oggetti = Calibrations(calibIndex).num_oggetti
		For i = 1 To num_oggetti
			Calibrations(calibIndex).OGGETTI_ARRAY(i).GiaLetto = False
		Next
	End Sub
	'############################################################################################################

	Public Sub SetCellDisplayValue(ByVal calibIndex As Integer, ByVal row As Integer, ByVal col As Integer, ByVal value As Double, ByVal objectIndex As Integer,
									ByVal rigaIndex As Integer)

		Dim j As Double, iii As Double
		Dim valMin As Double, valMax As Double
		Dim rawMin As ULong, rawMax As ULong
		Dim z As Double
		Dim testoMin As String, testoValore As String, parentesi As String
		Dim OGG As CalneZa.OggettoDescrittoreClass
		OGG = Calibrations(calibIndex).OGGETTI_ARRAY(objectIndex)
		' Only tipoBP 2 gives axis cells an interval tooltip. Row 0 carries the first axis across
		' columns, and column 0 carries the second axis down the rows.
		Select Case OGG.tipoBP
			Case 2
				If row = 0 Then
					' At the first visible breakpoint, the lower bound is j from
					' MinMaxIngCalcolato, computed from the row's Scaling, byte size, bit length,
					' sign and float flag. At any other breakpoint it is valMin from
					' ComputeScaledValues on the previous column.
					If col = GetFirstBp1Visible(calibIndex, objectIndex) Then
						Dim Scmm = OGG.riga(rigaIndex).Scaling
						Dim f1 = OGG.BytesSingolaVar
						Dim fBitLenght = OGG.lunghezza_in_bytes.QBit
						Dim Sign = OGG.Signed
						Dim Float = OGG.FloatValue
						Dim num_elementi2 As ULong = 0
						Dim num_elementi3 As ULong = 0
						CalneZa.EvneZa.MinMaxIngCalcolato(Scmm, f1, fBitLenght, Sign, Float, j, iii, num_elementi2, num_elementi3)
						z = j
					Else
						ComputeScaledValues(calibIndex, objectIndex, row, col - 1, rigaIndex, valMin, valMax, rawMin, rawMax)
						z = valMin
					End If
					testoMin = Trim(FORMATTA_VALORE(z, OGG.riga(rigaIndex).Format))
					testoValore = Trim(FORMATTA_VALORE(value, OGG.riga(rigaIndex).Format))
					parentesi = ""
					' The bracket is "[" only at column 1 and "]" elsewhere. For example,
					' formatted bounds 40 and 50 give the cell text 50 and the tooltip ]40 , 50].
					If col = 1 Then
						parentesi = "["
					Else
						parentesi = "]"
					End If
					CalibrationMenus(calibIndex).Grid_Filter.SetCelltext(row, col, testoValore, parentesi & testoMin & " , " & testoValore & "]")
				ElseIf col = 0 Then
					' The same scheme runs down column 0, using GetFirstBp2Visible and the
					' previous row.
					If row = GetFirstBp2Visible(calibIndex, objectIndex) Then
						Dim Scmm = OGG.riga(rigaIndex).Scaling
						Dim f1 = OGG.BytesSingolaVar
						Dim fBitLenght = OGG.lunghezza_in_bytes.QBit
						Dim Sign = OGG.Signed
						Dim Float = OGG.FloatValue
						Dim num_elementi2 As ULong = 0
						Dim num_elementi3 As ULong = 0
						CalneZa.EvneZa.MinMaxIngCalcolato(Scmm, f1, fBitLenght, Sign, Float, j, iii, num_elementi2, num_elementi3)
						z = j
					Else
						ComputeScaledValues(calibIndex, objectIndex, row - 1, col, rigaIndex, valMin, valMax, rawMin, rawMax)
						z = valMin
					End If
					testoMin = Trim(FORMATTA_VALORE(z, OGG.riga(rigaIndex).Format))
					testoValore = Trim(FORMATTA_VALORE(value, OGG.riga(rigaIndex).Format))
					parentesi = ""
					If row = 1 Then
						parentesi = "["
					Else
						parentesi = "]"
					End If
					CalibrationMenus(calibIndex).Grid_Filter.SetCelltext(row, col, testoValore, parentesi & testoMin & " , " & testoValore & "]")
				Else
					' Data cells get the formatted value and an empty tooltip.
					CalibrationMenus(calibIndex).Grid_Filter.SetCelltext(row, col, FORMATTA_VALORE(value, OGG.riga(rigaIndex).Format), "")
				End If
			Case Else
				Dim formato As String = OGG.riga(rigaIndex).Format
				' For virtual breakpoints, every riga except index 2 is formatted with "0" instead
				' of its own Format.
				If OGG.BpVirtuali And Not (rigaIndex = 2) Then formato = "0"
				CalibrationMenus(calibIndex).Grid_Filter.SetCelltext(row, col, FORMATTA_VALORE(value, formato), "")
		End Select
		OGG = Nothing
		' UpdateCellToolTip runs after every branch, with the same row, column and riga index.
		UpdateCellToolTip(calibIndex, row, col, rigaIndex)
	End Sub
	'############################################################################################################

	Public Function ParseNumericValue(ByVal testo As String) As Double
		Dim pos As Integer
		' Text after the first ")-" is parsed. For "(3)-12.5", InStr gives 3, so pos is 5 and Mid
		' returns "12.5".
		If InStr(testo, ")-") > 0 Then
			pos = InStr(testo, ")-") + 2
			ParseNumericValue = Val(Mid(testo, pos, Len(testo) - pos + 1))
		Else
			' Val reads the leading number using "." as the decimal point whatever the culture,
			' and returns 0 when the text has no leading number.
			ParseNumericValue = Val(testo)
		End If
	End Function
	'############################################################################################################
	Public Function ReadObjectBytes(ByVal calibIndex As Integer, ByRef oggetto As OggettoDescrittoreClass, ByRef buffer As Byte(), ByVal address As Long) As Boolean
		Dim b1 As Byte, b0 As Byte
		' The result starts as False so that each early Exit Function after a failed
		' ReadValueFromBytes reports failure. True is set only after every read succeeds.
		ReadObjectBytes = False
		Dim i As Integer, j As Integer, start As Integer, finish As Integer, inc As Integer
		' tipo 9 is a bit field, with byte_inizio.QBit as the start bit and
		' lunghezza_in_bytes.QBit as the bit count. A second byte is read only when the field
		' crosses into it: start 6 with length 4 ends at bit 9 and needs address+1, while start 2
		' with length 4 uses b1 = 0.
		If (oggetto.tipo = 9) Then
			If Not ReadValueFromBytes(calibIndex, address, b0) Then Exit Function
			If (oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit) > 8 Then
				If Not ReadValueFromBytes(calibIndex, address + 1, b1) Then Exit Function
			Else
				b1 = 0
			End If
			' Only buffer(0) receives the extracted value, and the device's LSBMSB flag is passed
			' on for the bit extraction.
			buffer(0) = valore_dei_bit_integer(b0, b1, oggetto.byte_inizio.QBit, oggetto.byte_inizio.QBit + oggetto.lunghezza_in_bytes.QBit - 1, Calibrations(calibIndex).ECTCommObj.DevIDVAR(Calibrations(calibIndex).BasicCalibrationInfo.Devicename).LSBMSB)
		Else

			' A single byte needs no ordering. With more bytes, LSBMSB True copies memory byte i
			' into buffer(i), and False reverses the order: with 4 bytes, address+0 lands in
			' buffer(3) and address+3 in buffer(0).
			Dim byteCount As Integer = CalneZa.MathModule.LimitaIntegerA(4, oggetto.BytesSingolaVar)
			Select Case byteCount
				Case 1
					start = 0
					finish = 0
					inc = 1
				Case Else
					If Calibrations(calibIndex).ECTCommObj.DevIDVAR(Calibrations(calibIndex).BasicCalibrationInfo.Devicename).LSBMSB Then
						start = 0
						finish = byteCount - 1
						inc = 1
					Else
						start = byteCount - 1
						finish = 0
						inc = -1
					End If

			End Select
			' Clearing first leaves zeros in every slot past byteCount, so the buffer must hold at
			' least byteCount elements. After a failed read, slots already written keep their
			' bytes.
			System.Array.Clear(buffer, 0, buffer.Length)
			i = -1
			For j = start To finish Step inc
				' i counts the bytes read upward from address, while j walks the buffer in the
				' chosen direction.
				i = i + 1
				If Not ReadValueFromBytes(calibIndex, address + i, b0) Then Exit Function
				buffer(j) = b0
			Next
		End If
		ReadObjectBytes = True
	End Function

End Module
End Namespace
