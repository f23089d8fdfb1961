' Sizes, orients and widens a potentiometer control that is looked up by the key of the control it
' belongs to. SetOrientation sets the cursor scale's orientation, measures the title and value
' texts, and derives the column width and the row and control heights from them. ApplyWidthLayout
' then either shows a side grid next to the first column or collapses it, depending on whether a
' linked table is loaded and the map is visible. In the 480x272 display mode the width fills the
' screen's client area instead.
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

	Public Screen As MelriZa.ScreenContent


	'cambia orientamento e configurazione handle:
	Public Sub SetOrientation(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal orientation As Integer)
		' In 480x272 mode without a loaded linked table, or with the map hidden, orientation 1 is
		' turned into 0.
		If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 And (Not ControlValidation.BitMaskHelper.HasLinkedTable(ctrl) Or Not ctrl.StoreMapVisibility) Then
			If orientation = 1 Then orientation = 0
		End If

		Dim found As Boolean
		' The found flag is not checked here, so the looked-up potentiometer is used as returned.
		Dim pot As MelriZa.Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, found)
		pot.MyCursor.LinearScales.Item(0).Orientation = orientation
		Dim maxWidth As Integer = 0
		Dim maxHeight As Integer = 0
		Dim textWidth As Integer
		Dim textHeight As Integer
		' Both texts are measured, and the larger width and height are kept. The value text gets a
		' trailing space.
		MeasureText(ctrl, pot.MyPotTitle.Text, textWidth, textHeight)
		If maxWidth < textWidth Then maxWidth = textWidth
		If maxHeight < textHeight Then maxHeight = textHeight
		MeasureText(ctrl, pot.MyValueText & " ", textWidth, textHeight)
		If maxWidth < textWidth Then maxWidth = textWidth
		If maxHeight < textHeight Then maxHeight = textHeight
		' The minimum width is 80 for orientation 1 in 480x272 mode and 39 otherwise.
		If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 And orientation = 1 Then
			If maxWidth < 80 Then maxWidth = 80
		Else
			If maxWidth < 39 Then maxWidth = 39
		End If
		maxHeight = maxHeight + 4
		' For orientation 0 the height is two text rows plus 39. For example, text height 16 gives
		' maxHeight 20 and a height of 79. With the map visible and a row height of 20, the height
		' is raised to 24 + 60 = 84.
		If orientation = 0 Then
			If maxWidth < 122 Then maxWidth = 122
			pot.MyLayout.ColumnStyles.Item(0).Width = maxWidth
			Dim totalHeight As Integer = maxHeight * 2 + 39
			Dim rowHeight As Single = ControlTypes.DataBinder.GetRowHeight(ctrl.Fonte.Size)
			If ctrl.StoreMapVisibility Then
				If totalHeight < 24 + rowHeight * 3 Then totalHeight = 24 + rowHeight * 3
			End If
			pot.Height = totalHeight
			' Rows 0 and 2 of the cursor layout each get the padded text height.
			pot.MyCursorLayout.RowStyles.Item(0).Height = maxHeight
			pot.MyCursorLayout.RowStyles.Item(2).Height = maxHeight
			ApplyLayoutMode(ctrl, False)
		Else
			pot.MyLayout.ColumnStyles.Item(0).Width = maxWidth
			Dim rowHeight As Single = ControlTypes.DataBinder.GetRowHeight(ctrl.Fonte.Size)
			' For orientation 1 the height is 122 plus two text rows. With the map visible it is
			' at least 4 plus three grid rows.
			pot.Height = 122 + 2 * maxHeight
			If ctrl.StoreMapVisibility Then
				If pot.Height < 4 + rowHeight * 3 Then pot.Height = 4 + rowHeight * 3
			End If
			pot.MyCursorLayout.RowStyles.Item(0).Height = maxHeight
			pot.MyCursorLayout.RowStyles.Item(2).Height = maxHeight
			ApplyLayoutMode(ctrl, True)
		End If
	End Sub
	''' <summary>
	''' Returns the orientation stored on the first linear scale by SetOrientation.
	''' </summary>
	Public Function GetOrientation(ByVal ctrl As TalvaLor.CtrlWinClass) As Integer
		Dim found As Boolean
		Dim pot As MelriZa.Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, found)
		Return pot.MyCursor.LinearScales.Item(0).Orientation
	End Function
	Public Sub ApplyLayoutMode(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal vertical As Boolean)
		Dim found As Boolean
		Dim pot As MelriZa.Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, found)

	End Sub
	''' <summary>
	''' Returns only whether the lookup found a potentiometer.
	''' </summary>
	Public Function HasPotentiometer(ByVal ctrl As TalvaLor.CtrlWinClass) As Boolean
		Dim found As Boolean
		Dim pot As MelriZa.Controllo_tipo_potenziometro = GetPotentiometer(ctrl.MyKeyInCollection, found)
		Return found
	End Function
	Public Sub ApplyWidthLayout(ByVal ctrl As TalvaLor.CtrlWinClass, ByVal pot As MelriZa.Controllo_tipo_potenziometro)
		If pot Is Nothing Then Exit Sub
		Dim compactWidth As Integer = 0
		If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 Then
			' The screen's client width less the VScrollBarO scrollbar and a 10-pixel margin. This
			' value is used only in 480x272 mode.
			compactWidth = Screen.ClientSize.Width - Screen.Controls.Item("VScrollBarO").Width - 10
		End If
		' The side grid is shown only when a linked table exists, was loaded correctly and the map
		' is visible. Each size is assigned only when it differs from the current value.
		If ControlValidation.BitMaskHelper.HasLinkedTable(ctrl) And pot.tabellaCollegatacaricataCorrettamente Then
			If ctrl.StoreMapVisibility Then
				If pot.MySideGrid.Columns.Count = 0 Then pot.MySideGrid.Columns.Add("0", "")
				If Not pot.MySideGrid.Visible Then pot.MySideGrid.Visible = True
				If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 Then
					If Not pot.Width = compactWidth Then pot.Width = compactWidth
				Else
					' The outside width is the first column plus the grid width.
					If Not pot.Width = pot.MyLayout.ColumnStyles(0).Width + GetGridWidth(ctrl) Then pot.Width = pot.MyLayout.ColumnStyles(0).Width + GetGridWidth(ctrl)
				End If
			Else
				' Hiding the grid also collapses column 1 to zero, so the control narrows to the
				' first column.
				If pot.MySideGrid.Visible Then pot.MySideGrid.Visible = False
				pot.MyLayout.ColumnStyles(1).Width = 0
				If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 Then
					If Not pot.Width = compactWidth Then pot.Width = compactWidth
					If Not pot.MyLayout.Width = compactWidth Then pot.MyLayout.Width = compactWidth
					If Not pot.MyLayout.ColumnStyles(0).Width = compactWidth Then pot.MyLayout.ColumnStyles(0).Width = compactWidth
				Else
					If Not pot.Width = CInt(pot.MyLayout.ColumnStyles(0).Width) Then pot.Width = CInt(pot.MyLayout.ColumnStyles(0).Width)
				End If
			End If
		Else
			If pot.MySideGrid.Visible Then pot.MySideGrid.Visible = False
			pot.MyLayout.ColumnStyles(1).Width = 0
			If GetDisplayMode() = Common.WindowManager.Compact.PC_480_272 Then
				If Not pot.Width = compactWidth Then pot.Width = compactWidth
				If Not pot.MyLayout.Width = compactWidth Then pot.MyLayout.Width = compactWidth
				If Not pot.MyLayout.ColumnStyles(0).Width = compactWidth Then pot.MyLayout.ColumnStyles(0).Width = compactWidth
			Else
				If Not pot.Width = CInt(pot.MyLayout.ColumnStyles(0).Width) Then pot.Width = CInt(pot.MyLayout.ColumnStyles(0).Width)
			End If
		End If
	End Sub
	''' <summary>
	''' Scans the primary grid's rows in order and returns the first one whose Tag, as a string,
	''' equals the tag. The result is Nothing when no row matches.
	''' </summary>
	Public Sub FindRowByTag(ByVal tag As String, ByVal grid As DevComponents.DotNetBar.SuperGrid.SuperGridControl, ByRef result As DevComponents.DotNetBar.SuperGrid.GridRow)
		result = Nothing
		For Each row As DevComponents.DotNetBar.SuperGrid.GridRow In grid.PrimaryGrid.Rows
			If CStr(row.Tag) = tag Then
				result = row
				Exit For
			End If
		Next
	End Sub
End Class
End Namespace
