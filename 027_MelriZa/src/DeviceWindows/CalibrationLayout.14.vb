' Refreshes the editor window's right-click menu so that each item's visibility, enabled state,
' check mark and caption match the current window. UpdateContextMenu reads two shared sources: the
' window record AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex), and the control list
' ListaControllidiFinestra filtered by this window's index. It writes only to Screen.ContextMS. It
' first applies settings that depend on edit mode, permissions and the frozen state, then branches
' on the window's communication submode to build the strip-chart, display or calibration menu.
' Last, it hides layout items whenever GetDisplayMode returns a nonzero value. Later steps
' overwrite earlier ones, so the order of the blocks decides the final state of many items.
Option Strict Off
Option Explicit On

Imports MelriZa

Namespace DeviceWindows
Partial Friend Class CalibrationLayout

	''' <summary>
	''' Sets the menu state again on each call from the current window record, control list and
	''' helper results. Each item is looked up by name through the ToolStripItemCollection string
	''' indexer, which yields Nothing for an unknown name, so every named item must exist in
	''' Screen.ContextMS or the following property access fails. Items passed through DirectCast
	''' must be ToolStripMenuItem instances.
	''' </summary>
	Public Sub UpdateContextMenu()
		Dim currWin As TalvaLor.CtrlWinClass
		Dim MultipleSelection_w_DB_Objects As Boolean

		' The flag becomes True when at least one updatable control of this window is selected or
		' has tipo 104 or 105. A qualifying control with tipo 1 resets it to False and stops the
		' scan, so one such control vetoes the result whatever came before it. Example: qualifying
		' controls of tipo 11 then tipo 1 give True, then False; qualifying controls of tipo 11
		' and 104 give True. With no qualifying control it stays False.
		MultipleSelection_w_DB_Objects = False
		For Each currWin In AppContext.AppState.ListaControllidiFinestra
			' VB's And does not short-circuit, so every part of this test is evaluated for each
			' control in the shared list. The windowindex comparison limits the result to controls
			' of this window.
			If currWin.windowindex = WindowIndex And currWin.CtrlAggiornabile And (currWin.Selected = True Or currWin.tipo = 104 Or currWin.tipo = 105) Then
				MultipleSelection_w_DB_Objects = True
				If (currWin.tipo = 1) Then
					MultipleSelection_w_DB_Objects = False
					Exit For
				End If
			End If
		Next

		' Unlike the flag above, this one ignores selection. It is True as soon as any updatable
		' control of this window has a tipo other than 1, and the loop never exits early, so a
		' tipo-1 control does not veto it. Example: updatable controls of tipo 1 and 11 give True;
		' only tipo-1 controls, or none at all, give False.
		Dim MultipleSelection_w_Samplings As Boolean
		MultipleSelection_w_Samplings = False
		For Each currWin In AppContext.AppState.ListaControllidiFinestra
			If currWin.windowindex = WindowIndex And currWin.CtrlAggiornabile And (currWin.tipo <> 1) Then
				MultipleSelection_w_Samplings = True
			End If
		Next

		' Send-to-chart is enabled only while editing is switched off for this window; whether it
		' is ticked is decided later per submode.
		If (AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata = True) Then
			Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = False
        Else
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = True
        End If

        ' The two check marks copy the window record directly, so the log item and the edit-mode
        ' item show the current LogEnable and Modifica_Abilitata values each time the menu is
        ' refreshed.
        DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE"), System.Windows.Forms.ToolStripMenuItem).Checked = AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).LogEnable

        DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE"), System.Windows.Forms.ToolStripMenuItem).Checked = AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata

		' Walks the items in menu order and copies the edit-mode flag into Enabled for every item
		' whose Text is not "-". It stops after the item whose Tag is "WINEDITOR_POPUP_ENABLE",
		' and that item is itself processed before the exit. Items after it keep their previous
		' Enabled state, and if no item carries that Tag the whole menu is processed. The stop
		' test uses Tag, while the named lookups elsewhere use the item's Name.
		For itemIndex As Integer = 0 To Screen.ContextMS.Items.Count - 1
			If Screen.ContextMS.Items(itemIndex).Text <> "-" Then
				Screen.ContextMS.Items(itemIndex).Enabled = AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata
			End If
			If CStr(Screen.ContextMS.Items(itemIndex).Tag) = "WINEDITOR_POPUP_ENABLE" Then
				Exit For
			End If
		Next
		' Re-enables the edit-mode toggle and the save and container items that the loop may have
		' just disabled. Their state then depends on the permission and frozen test below rather
		' than on edit mode.
		Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Enabled = True
		Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE").Enabled = True
        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE_AS").Enabled = True
        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = True
        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CONTAINER_PROPERTIES").Enabled = True

        ' Without the display-edit permission, or when the window is frozen, the edit-mode toggle,
        ' sort and the save items are disabled. The submode branches below can still change some
        ' of these; for example, the strip-chart branch disables the toggle in any case.
        If Not UserRights.EditPermissions.PropModificaDisplay Or AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Frozen Then
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Enabled = False
			Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SORT").Enabled = False
			Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE").Enabled = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE_AS").Enabled = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = False

        End If

        ' The info item is always enabled. For a frozen window, the properties item is disabled
        ' and the color item is hidden. The properties caption is reset to the plain text from
        ' CT_MSG0, which drops any suffix added on an earlier call. The submode branches below may
        ' set these items again.
        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_INFO").Enabled = True
        If AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Frozen Then
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
        End If


        ' Any submode other than the three handled here keeps the menu as set by the common steps
        ' above, apart from the final display-mode check.
        Select Case AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Sottomodalita_comunicazione
            ' Strip-chart windows get a reduced menu. The send-to-chart item is ticked and later
            ' hidden, the edit-mode toggle is disabled and later hidden, and every item for
            ' adding, arranging, copying or deleting controls is hidden. Logging, sort and the
            ' sampling items can remain.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART

                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART"), System.Windows.Forms.ToolStripMenuItem).Checked = True

                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Enabled = False



                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_TEXT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LED").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEASURE").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYDUMP").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_POT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_GAUGE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MOVE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_COPY").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False
                ' Both sampling items are hidden in user view. Otherwise, handling follows the
                ' selection-based flag and the value list follows the any-non-tipo-1 flag computed
                ' at the top.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_DB_Objects
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_Samplings
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT").Visible = False

                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False

                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False

                ' The send-to-chart item is hidden even though it was ticked above, while the log
                ' item stays visible.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE").Visible = True

                ' Sort stays visible here, while properties and the color item end up hidden and
                ' disabled whatever the frozen state.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SORT").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = False

            ' Ordinary display windows get the full editing menu. Items are first shown with
            ' default states and then refined by selection, edit mode and the selected controls'
            ' variable data, so the order of the following blocks matters.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY
                DirectCast(Screen.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), System.Windows.Forms.ToolStripMenuItem).Checked = False

                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_TEXT").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LED").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEASURE").Visible = True
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYADDRESS").Visible = True
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYDUMP").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_POT").Visible = True
                ' The gauge entry appears only when GaugeSettings.ExistsGauge is True; the
                ' calibration entries are never offered in this submode.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_GAUGE").Visible = GaugeTypes.GaugeSettings.ExistsGauge
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MOVE").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_COPY").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_DB_Objects
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_Samplings

                ' All four select sub-items are made visible as a baseline. The device and
                ' factory-name entries are decided again further down, so in this submode these
                ' assignments only settle the hidden-objects and external-objects entries.
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = True
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = True

                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SORT").Visible = True
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Visible = True

                ' The color item is offered only when MultipleSelection_CommonColor returns True;
                ' the full-edit branch below repeats the same test.
                If MultipleSelection_CommonColor() Then
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                Else
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                End If

                ' Alignment, sizing, move and reset-properties start disabled. Alignment and
                ' sizing are enabled just below when a control is selected in edit mode. Move and
                ' reset-properties are enabled only in the full-edit branch further down.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MOVE").Enabled = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False

                If HasSelectedControl() And AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata Then
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Enabled = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Enabled = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Enabled = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Enabled = True
                End If

                ' When HasNamedWindow returns True, the select-by-device entry is shown and
                ' FillSelectByDeviceMenu receives that submenu item to populate. Otherwise the
                ' entry is hidden.
                If HasNamedWindow() And AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then

                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                    FillSelectByDeviceMenu(DirectCast(DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE"), System.Windows.Forms.ToolStripMenuItem))
                Else
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                End If

                ' The factory-name selection entry is shown only when every test in the nested
                ' chain below passes, and each failing level hides it. It is therefore hidden
                ' when: no control is selected; SelectedWindow is Nothing; the selected control
                ' has tipo 1 or an empty DbMisCompleto; its variable entry on device 0 is not
                ' ElfOriented; the reference variable is empty; or the selection does not share
                ' one object name and variable.
                Dim TypeObjFullname As String
                Dim VariabileScalare As String
                Dim Multiple_Select_CommonFactoryName As Boolean

                If HasSelectedControl() Then
                    If Not FormManagement.FormManager.SelectedWindow Is Nothing Then
                        If (FormManagement.FormManager.SelectedWindow.tipo <> 1) And FormManagement.FormManager.SelectedWindow.DbMisCompleto_get() <> "" Then
                            ' The lookup always uses the first communication device and indexes
                            ' DevIDVAR with DbMisBasePuro_get of the selected control. Only
                            ' entries flagged ElfOriented go on to the comparison.
                            If AppContext2.AppContext.commDevices(0).ECTCommObj.DevIDVAR(FormManagement.FormManager.SelectedWindow.DbMisBasePuro_get()).ElfOriented = True Then
                                ' The reference object name is stored in upper case so that the
                                ' comparison below ignores case. VariabileScalare starts empty and
                                ' is filled according to the control type.
                                TypeObjFullname = FormManagement.FormManager.SelectedWindow.DbMisCompleto_get().ToUpper
                                VariabileScalare = ""

                                Multiple_Select_CommonFactoryName = True
                                ' For tipo 11 and 13, the reference variable is rebuilt from the
                                ' control's CustomTitle through ReconstructDatapoolVar. If that
                                ' yields an empty string and the title starts with "0X" in either
                                ' case, the raw title is used instead. Every other type takes
                                ' VarAddressAndSize.VarSource.FactoryName.
                                Select Case FormManagement.FormManager.SelectedWindow.tipo
                                    Case 11, 13
                                        VariabileScalare = Common.WindowManager.ReconstructDatapoolVar(FormManagement.FormManager.SelectedWindow.CustomTitle)
                                        If VariabileScalare = "" Then
                                            If UCase(FormManagement.FormManager.SelectedWindow.CustomTitle).StartsWith("0X") Then
                                                VariabileScalare = FormManagement.FormManager.SelectedWindow.CustomTitle
                                            End If

                                        End If
                                    Case Else
                                        VariabileScalare = FormManagement.FormManager.SelectedWindow.VarAddressAndSize.VarSource.FactoryName
                                End Select


                                ' An empty reference variable leaves nothing to match, so the
                                ' entry stays hidden.
                                If VariabileScalare <> "" Then

                                    ' Every selected control of this window must match the
                                    ' reference, including the selected control itself, which
                                    ' matches trivially. A selected tipo 1 fails at once. Tipo 11
                                    ' and 13 are compared by object name and by the variable
                                    ' rebuilt from their own titles with the same "0X" fallback;
                                    ' other types are compared by object name and FactoryName. The
                                    ' first mismatch clears the flag and leaves the loop. Example:
                                    ' two selected tipo-11 controls with equal DbMisCompleto whose
                                    ' titles rebuild to the same variable keep the flag True;
                                    ' another selected control with a different FactoryName turns
                                    ' it False.
                                    For Each currWin In AppContext.AppState.ListaControllidiFinestra
                                        If currWin.windowindex = WindowIndex Then
                                            If currWin.Selected Then

                                                Select Case currWin.tipo
                                                    Case 1
                                                        Multiple_Select_CommonFactoryName = False
                                                        Exit For
                                                    Case 11, 13
                                                        Dim CurrVariabileScalare As String = Common.WindowManager.ReconstructDatapoolVar(currWin.CustomTitle)
                                                        If CurrVariabileScalare = "" Then
                                                            If UCase(currWin.CustomTitle).StartsWith("0X") Then
                                                                CurrVariabileScalare = currWin.CustomTitle
                                                            End If

                                                        End If
                                                        ' Object names are compared through ToUpper, while
                                                        ' the variable strings are compared without any
                                                        ' conversion.
                                                        If currWin.DbMisCompleto_get().ToUpper <> TypeObjFullname.ToUpper Or CurrVariabileScalare <> VariabileScalare Then
                                                            Multiple_Select_CommonFactoryName = False
                                                            Exit For
                                                        End If
                                                    Case Else
                                                        If currWin.DbMisCompleto_get().ToUpper <> TypeObjFullname.ToUpper Or currWin.VarAddressAndSize.VarSource.FactoryName <> VariabileScalare Then
                                                            Multiple_Select_CommonFactoryName = False
                                                            Exit For
                                                        End If
                                                End Select
                                            End If
                                        End If
                                    Next

                                    ' Only the entry's visibility follows the flag; its Enabled
                                    ' state is set separately by the edit-mode test below.
                                    If Multiple_Select_CommonFactoryName Then
                                        DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                                    Else
                                        DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                                    End If
                                Else
                                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False

                                End If
                            Else
                                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                            End If
                        Else
                            DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False

                        End If
                    Else
                        DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False

                    End If
                Else
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False

                End If

                ' The select submenu and its select-all entry are visible only when HasWindow
                ' returns True.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT").Visible = HasWindow()
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Visible = HasWindow()

                ' In edit mode, select-all, by-device and by-factory-name are enabled. The
                ' hidden-objects entry, the external-objects entry and resize-window are enabled
                ' only when SelectStackedControls and SelectOutsideControls return True for the
                ' arguments passed. Outside edit mode, all of them are disabled.
                If AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata Then

                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Enabled = True
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = True
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = True
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = SelectStackedControls(True)
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = SelectOutsideControls(True, False)
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = SelectOutsideControls(True, True)


                Else
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Enabled = False
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = False
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = False
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = False
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = False
                End If


                ' This branch covers the case with no selection or with edit mode off. Copy,
                ' delete and reset-properties are disabled. UpdateUndoRedoItems runs before the
                ' undo check further down, so that check can still override it.
                If Not HasSelectedControl() Or Not AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata Then
                    UpdateUndoRedoItems()
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_COPY").Enabled = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False

                    ' Properties is enabled only for a selection in an unfrozen window whose
                    ' selected types do not combine 4 or 5 with 1. In that combined case, the
                    ' caption gets the incompatible-controls text appended. The caption is rebuilt
                    ' from the base text on every path, so a suffix from an earlier call never
                    ' accumulates.
                    If HasSelectedControl() And Not AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Frozen Then
                        If (HasSelectedOfType(4) Or HasSelectedOfType(5)) And HasSelectedOfType(1) Then
                            'almeno uno è una potenziometro virtuale o grafico multiled allora non consento la proprietà comune
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                        Else
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = True
                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                        End If
                    Else
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                    End If


                Else

                    ' Full-edit branch, reached with a selection while editing is on. The
                    ' selection-related items are enabled, and the hidden, external and resize
                    ' availability is computed again from SelectStackedControls and
                    ' SelectOutsideControls. Properties follows the same type-combination rule as
                    ' above, without the frozen test.
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Enabled = True
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = SelectStackedControls(True)
                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = SelectOutsideControls(True, False)
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = SelectOutsideControls(True, True)
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MOVE").Enabled = True

					Screen.ContextMS.Items.Item("WINEDITOR_POPUP_COPY").Enabled = True
					Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = True
					Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = True

					If (HasSelectedOfType(4) Or HasSelectedOfType(5)) And HasSelectedOfType(1) Then
                        'almeno uno è una potenziometro virtuale o grafico allora non consento la proprietà comune
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                    Else
						Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Enabled = True
						Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
					End If

					If MultipleSelection_CommonColor() Then
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                    Else
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                    End If

                    ' Undo and redo are updated last in this branch so that the unmodified-data
                    ' check after the If can still disable them.
                    UpdateUndoRedoItems()
                End If

                ' Runs after the UpdateUndoRedoItems call in either branch, so when
                ' StatoDatiModificati is False, undo and redo end up disabled whatever that method
                ' set.
                If Not AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).StatoDatiModificati Then
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Enabled = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Enabled = False
                End If

            ' Calibration windows hide the display-control add items, undo and redo, and the
            ' database separator, and keep logging visible. Select-all is offered only when
            ' HasWindow is True, and the hidden-objects, external-objects and resize entries are
            ' hidden.
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART"), System.Windows.Forms.ToolStripMenuItem).Checked = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_TEXT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEASURE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LED").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_POT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_GAUGE").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MEMORYDUMP").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_UNDO").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDO").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE").Visible = True
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Visible = HasWindow()
				DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
				DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False
				Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False

                ' With no objects in the window (QuantitaOggettiFinestra equal to 0), the menu
                ' offers the calibration add entries: the value entry always, and the curve and
                ' map entries only when ShowCalibrationMaps is True. Delete, select and both
                ' sampling items are hidden, and the edit-mode toggle is shown.
                If (AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).QuantitaOggettiFinestra = 0) Then
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = Appearance.AppearanceSettings.ShowCalibrationMaps
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = Appearance.AppearanceSettings.ShowCalibrationMaps
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Visible = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Visible = True
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT").Visible = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = False
                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False
                Else
                    ' With objects present, the first control of this window whose tipo is 103,
                    ' 110, 104 or 105 decides the menu and ends the scan. Controls of other types
                    ' are skipped, and if none matches, this loop changes nothing.
                    For Each currWin In AppContext.AppState.ListaControllidiFinestra
                        If currWin.windowindex = WindowIndex Then
                            Select Case currWin.tipo
                                ' For tipo 103 and 110, adding a value is enabled only in edit
                                ' mode. In edit mode, delete is shown and is enabled only when a
                                ' control is selected; outside edit mode, both are disabled. The
                                ' curve and map entries are hidden here even when
                                ' ShowCalibrationMaps is True.
                                Case 103, 110

                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                    If (AppContext.AppState.DISPLAYINFORMATIONS(WindowIndex).Modifica_Abilitata) Then
                                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = True
                                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Visible = True
                                        If HasSelectedControl() Then
                                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = True
                                        Else
                                            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = False
                                        End If

                                    Else
                                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = False
                                        Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = False
                                    End If
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_DB_Objects
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_Samplings
                                    Exit For
                                ' For tipo 104, delete is shown and enabled regardless of edit
                                ' mode or selection. The edit-mode toggle, add entries, select
                                ' submenu and resize item are hidden, and the log item takes the
                                ' instant-log caption from CT_MSG0. Of the two sampling items,
                                ' only sampling handling can appear.
                                Case 104

                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Visible = False


                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT").Visible = False
                                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_DB_Objects
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False
                                    Exit For
                                ' Tipo 105 receives exactly the same settings as the tipo 104 case
                                ' above.
                                Case 105

                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_DELETE").Enabled = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ENABLE").Visible = False

                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT").Visible = False
                                    DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTALL").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_LOGENABLE").Text = AppContext2.AppContext.CT_MSG0("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = Not AddressResolver.AddressResolver.IsUserView And MultipleSelection_w_DB_Objects
                                    Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False
                                    Exit For

                            End Select
                        End If
                    Next
                End If
                ' These closing settings apply whichever branch ran above. Layout, move, copy and
                ' reset-properties are hidden, and every select sub-item except select-all is
                ' hidden. Send-to-chart, sort, properties and color are also hidden, with color
                ' disabled as well.
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_MOVE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_COPY").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False

                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SORT").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_PROPERTIES").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
        End Select

        ' A nonzero GetDisplayMode result hides the alignment, sizing and resize-window items and
        ' the hidden-objects and external-objects select entries in every submode, overriding what
        ' the branches above set. With a zero result, the submode settings stand.
        If GetDisplayMode() <> 0 Then

            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNX").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_ALIGNY").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_REDIM").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SIZERESET").Visible = False
            Screen.ContextMS.Items.Item("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
            DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
            DirectCast(Screen.ContextMS.Items.Item("WINEDITOR_POPUP_SELECT"), System.Windows.Forms.ToolStripMenuItem).DropDownItems.Item("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

        End If

    End Sub


End Class
End Namespace
