' Recomputes the display editor's context menu: which items are visible, enabled and checked, and
' some captions, all from the current window's state. It first scans the window's control cache
' for two sampling flags. It then applies rules that hold in every mode: the edit switch, save
' permissions and freezing. Next it branches on the communication sub-mode (strip chart, display
' or calibration), where selection helpers such as HasSelection and IsAnySelectedOfType refine
' individual items. Items are looked up by Name in ContentPanel.ContextMS, and select-related
' entries sit inside the WINEDITOR_POPUP_SELECT dropdown. A ResolveKind check runs last, so the
' items it hides stay hidden whatever the mode branch chose.
Imports TalvaLor
Imports MelriZa

Namespace DisplayEditor
Partial Friend Class DisplayController
    ''' <summary>
    ''' The result is the state ContentPanel.ContextMS is left in. Later assignments win over
    ''' earlier ones, so block order matters: mode-independent rules, then the sub-mode branch, then
    ''' the ResolveKind override. Looking up a name the collection lacks yields Nothing, and setting
    ''' a property on it throws. So every name used here must exist as an item Name, or as a
    ''' dropdown item Name under the select entry.
    ''' </summary>
    Public Sub UpdateContextMenu()


        ' Loop variable for the For Each over the control cache in the calibration branch.
        Dim cc As CtrlWinClass

        'aggiornamento grafica subordinate
        'gestione controlli abilitati /not abilitati  display root 
        Dim custom_ctrl_sampling_enabled As Boolean = False
        ' Ends True when some updatable control is selected or is a value-list type, unless a
        ' qualifying DIMMI control is met. Gates the sampling-handling item.
        Dim s_sampling_enabled As Boolean = False

        ' A structure enumerator over the dictionary's values, walked by hand and disposed in
        ' Finally, so disposal happens even if a property read throws mid-scan.
        Dim cek As Dictionary(Of Integer, CtrlWinClass).ValueCollection.Enumerator
        Dim c As CtrlWinClass
        Try
            ' ControlCache(FormIndex) holds this window's controls keyed by integer. An empty
            ' cache leaves both flags False, which hides both sampling items in every mode.
            cek = MelriZaCommonModule.ControlCache(FormIndex).Values.GetEnumerator
            Do While cek.MoveNext
                c = cek.Current
                ' A control qualifies when it is updatable and either selected or of type
                ' CUSTOMDB_VALUELIST or ALARM_VALUELIST. Value-list controls therefore count even
                ' when not selected.
                If c.CtrlAggiornabile And (c.Selected Or c.tipo = Ctrl_Type.CUSTOMDB_VALUELIST Or c.tipo = Ctrl_Type.ALARM_VALUELIST) Then
                    s_sampling_enabled = True
                    ' A qualifying DIMMI forces False and ends the scan, so enumeration order does
                    ' not matter. Example: [A selected and updatable, then a selected updatable
                    ' DIMMI] gives True at A, then False at the DIMMI, then exit. In reverse order
                    ' the DIMMI exits first with False. Without a qualifying DIMMI, one qualifying
                    ' control is enough for True.
                    If c.tipo = Ctrl_Type.DIMMI Then
                        s_sampling_enabled = False
                        Exit Do
                    End If
                End If
            Loop
        Finally
            cek.Dispose()
        End Try

        'come sopra, senza limitazione alla selezione corrente
        Dim cek2 As Dictionary(Of Integer, CtrlWinClass).ValueCollection.Enumerator
        Dim c2 As CtrlWinClass
        Try
            cek2 = MelriZaCommonModule.ControlCache(FormIndex).Values.GetEnumerator
            Do While cek2.MoveNext
                c2 = cek2.Current
                ' Second pass over the same cache that ignores selection. Any updatable non-DIMMI
                ' control sets the flag, and there is no early exit, so a DIMMI here just doesn't
                ' count instead of vetoing the result.
                If c2.CtrlAggiornabile And Not (c2.tipo = Ctrl_Type.DIMMI) Then
                    custom_ctrl_sampling_enabled = True
                End If
            Loop
        Finally
            cek2.Dispose()
        End Try


        'VALUTAZIONE STATO INTERRUTTORE ABILITAZIONE MODIFICA
        If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then
            ' Sending to the chart is offered only while editing is off. The index loop below may
            ' overwrite this Enabled value if the item sits before the item tagged
            ' WINEDITOR_POPUP_ENABLE.
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = False
        Else
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Enabled = True
        End If

        ' These check marks mirror the form-state flags, so the menu always shows the current
        ' logging and edit-switch values when it opens.
        CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE"), ToolStripMenuItem).Checked = MelriZaCommonModule.FormStates(FormIndex).LogEnable
        CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE"), ToolStripMenuItem).Checked = MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata

        ' Walks items from index 0 and copies the edit switch into Enabled for every item whose
        ' Text isn't "-". It stops after the item whose Tag is WINEDITOR_POPUP_ENABLE, and items
        ' after that one are left unchanged. Tag, not Name, decides the stop, so if no item
        ' carries that Tag every item is processed. With editing off this also disables the switch
        ' itself, which is why it is re-enabled right after.
        For i As Integer = 0 To ContentPanel.ContextMS.Items.Count - 1
            If ContentPanel.ContextMS.Items(i).Text <> "-" Then
                ContentPanel.ContextMS.Items(i).Enabled = MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata
            End If
            If CStr(ContentPanel.ContextMS.Items(i).Tag) = "WINEDITOR_POPUP_ENABLE" Then
                Exit For
            End If
        Next

        ' Turns the edit switch, save commands and container properties back on after the loop, so
        ' they stay reachable even with editing off. The permission and freeze test below can
        ' still disable most of them.
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = True
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE").Enabled = True
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AS").Enabled = True
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = True
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CONTAINER_PROPERTIES").Enabled = True

        ' A false replace-and-set permission flag, or a frozen form, disables the switch, sort and
        ' all three save commands. CONTAINER_PROPERTIES is not in this list, so it stays enabled
        ' from the block above.
        If Not AccessControl.EditPermissions.flagEnaReplaceAndSetSet Or MelriZaCommonModule.FormStates(FormIndex).Frozen = True Then
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Enabled = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE").Enabled = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AS").Enabled = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAVE_AND_FREEZE").Enabled = False
        End If

        ' Info is enabled unconditionally, after the loop that may have disabled it.
        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_INFO").Enabled = True

        'gestione voce di menu freezed 
        If MelriZaCommonModule.FormStates(FormIndex).Frozen = True Then
            ' On a frozen form, properties is disabled and its caption reset to the plain
            ' localized phrase. This drops any incompatible-controls suffix a previous refresh
            ' appended. The color item is hidden and disabled. Mode branches below can still
            ' change these items.
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
        End If

        ' Three sub-modes are handled. Any other value skips every mode-specific assignment and
        ' leaves those items as they already were.
        Select Case MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione
            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY_STRIPCHART


                ' Strip-chart mode: the chart item is checked, though it is hidden further down in
                ' this branch. Add, layout, edit, undo/redo, select, resize, properties and color
                ' items are all hidden. Logging and sort remain, and the sampling items appear
                ' only as their flags allow.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = True

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Enabled = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False
                ' Sampling items appear only when UseAsyncReads is False and the matching flag is
                ' True. Example: with UseAsyncReads False and s_sampling_enabled True,
                ' SAMPLINGHANDLING shows. With UseAsyncReads True, both are hidden whatever the
                ' flags say. The display and calibration branches repeat the same expressions.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And s_sampling_enabled
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And custom_ctrl_sampling_enabled

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False

                'abilitazione menu gestione sorvaglianza 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True
                ' Logging and sort stay visible here. Properties stays disabled and color stays
                ' hidden and disabled, overriding the frozen-state block for these items.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False

            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_DISPLAY

                ' Display mode: the chart item is unchecked and shown again, along with the add,
                ' layout and edit items. The calibration creation items are hidden, and the gauge
                ' item follows GagesEnabled. Visibility is set before Enabled is decided below, so
                ' an item can end up visible yet disabled.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = AppContext.AppContext.GagesEnabled
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = True
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And s_sampling_enabled
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And custom_ctrl_sampling_enabled

                ' All four select sub-items start visible. The by-device and by-factory-name
                ' entries are then narrowed by the checks that follow.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = True
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = True

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = True

                'abilitazione menu gestione sorvaglianza 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True
                ' Log and sort are visible, and properties is made visible. Its Enabled state and
                ' caption are decided by the selection branches further down.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = True
                'il pulsante properties, disabilitato in run inizialmente, viene abilitato ora dal motore comando sorvaglianza
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = True
                ' The color item's visibility and Enabled both follow ChooseColor, which is
                ' evaluated again in the selection-with-editing branch below.
                If ChooseColor() = True Then
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                Else
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                End If
                'comandi non abilitati in esecuzione senza selezione oggetti
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = False
                ' With the line above, every layout command starts disabled. Align, align X/Y,
                ' resize and size reset come back only with a selection and editing on. MOVE and
                ' RESET_PROPERTIES are enabled only in the selection branch further down.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Enabled = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False
                ' Example: with one selected control and editing on, the five layout items are
                ' enabled. With editing off, they stay disabled from the lines above.
                If HasSelection() = True And MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = True Then
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Enabled = True
                End If
                'radio delle finestre abilitato solo se ci sono controlli compatibili con la funzione di selezione periferiche, in caso di selezionato disabilitato
                If HasNamedItems() = True And MelriZaCommonModule.FormStates(FormIndex).Sottomodalita_comunicazione <> DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then
                    ' The by-device entry shows only when HasNamedItems is True and the sub-mode
                    ' isn't calibration. When shown, it is passed to BuildRecentFilesMenu on every
                    ' refresh; otherwise it is hidden.
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = True
                    BuildRecentFilesMenu(CType(CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE"), ToolStripMenuItem))
                Else
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                End If
                'abilito la selezione ctrl per factory name per i controlli prodotto se è attivo settato il protocollo elf
                If HasSelection() = True Then
                    ' Select-by-factory-name shows only if all of these hold: a selection exists,
                    ' ActiveControl is set, and its type isn't DIMMI. Its DbMisCompleto_get must
                    ' also be non-empty, and the DevIDVAR entry keyed by DbMisBasePuro_get must
                    ' have ElfOriented set. Finally, a factory name must be derivable and every
                    ' selected control must agree with it. Each failed level hides the entry in
                    ' its own Else.
                    If PropertiesPanel.FormController.ActiveControl IsNot Nothing Then
                        If PropertiesPanel.FormController.ActiveControl.tipo <> Ctrl_Type.DIMMI And PropertiesPanel.FormController.ActiveControl.DbMisCompleto_get() <> "" Then
                            ' Only the first entry of AppContext.Devices is consulted, whichever
                            ' control is active.
                            If AppContext.AppContext.Devices(0).ECTCommObj.DevIDVAR(PropertiesPanel.FormController.ActiveControl.DbMisBasePuro_get()).ElfOriented Then
                                ' Reference values for the scan: the active control's upper-cased
                                ' DbMisCompleto_get and its factory name. IsSingleControlSelected
                                ' starts True and turns False only on a mismatch. It means all
                                ' selected controls agree, not literally that one control is
                                ' selected.
                                Dim CurrCtrlDbMisc As String = PropertiesPanel.FormController.ActiveControl.DbMisCompleto_get.ToUpper
                                Dim CurrCtrlFactoryName As String = ""
                                Dim IsSingleControlSelected As Boolean = True
                                Dim CtrlColl As Dictionary(Of Integer, CtrlWinClass).ValueCollection.Enumerator
                                Dim ctrl_sel As CtrlWinClass

                                ' Calibration-block controls take the name from CustomTitle
                                ' through ExtractParenthesizedText. If that is empty and the title
                                ' starts with 0X in any letter case, the whole title is used.
                                ' Example: CustomTitle "0x1A" with an empty extraction gives UCase
                                ' "0X1A", which starts with "0X", so the name is "0x1A" as
                                ' written. Other types read
                                ' VarAddressAndSize.VarSource.FactoryName.
                                Select Case PropertiesPanel.FormController.ActiveControl.tipo
                                    Case Ctrl_Type.CALBLOCK_DO_SCRITTURA, Ctrl_Type.CALBLOCK_DO_CONFRONTO
                                        CurrCtrlFactoryName = App.DeviceStatus.CalibrationTools.ExtractParenthesizedText(PropertiesPanel.FormController.ActiveControl.CustomTitle)
                                        If CurrCtrlFactoryName = "" Then
                                            If UCase(PropertiesPanel.FormController.ActiveControl.CustomTitle).StartsWith("0X") Then CurrCtrlFactoryName = PropertiesPanel.FormController.ActiveControl.CustomTitle
                                        End If
                                    Case Else
                                        CurrCtrlFactoryName = PropertiesPanel.FormController.ActiveControl.VarAddressAndSize.VarSource.FactoryName
                                End Select

                                ' An empty derived name hides the entry without scanning.
                                If CurrCtrlFactoryName <> "" Then

                                    Try
                                        ' Scans the whole cache but examines only selected
                                        ' controls. Each one's name is derived with the same
                                        ' per-type rules as the active control, so the comparison
                                        ' is like for like.
                                        CtrlColl = MelriZaCommonModule.ControlCache(FormIndex).Values.GetEnumerator
                                        'controllo se ho solo ed esclusivamente il controllo corrente come selezionato 

                                        Do While CtrlColl.MoveNext
                                            ctrl_sel = CtrlColl.Current
                                            If ctrl_sel.Selected Then

                                                Select Case ctrl_sel.tipo

                                                    ' Any selected DIMMI hides the entry and ends the
                                                    ' scan at once.
                                                    Case Ctrl_Type.DIMMI
                                                        IsSingleControlSelected = False
                                                        Exit Do

                                                    Case Ctrl_Type.CALBLOCK_DO_SCRITTURA, Ctrl_Type.CALBLOCK_DO_CONFRONTO


                                                        Dim Cname As String = App.DeviceStatus.CalibrationTools.ExtractParenthesizedText(ctrl_sel.CustomTitle)

                                                        If Cname = "" Then
                                                            If UCase(ctrl_sel.CustomTitle).StartsWith("0X") Then Cname = ctrl_sel.CustomTitle
                                                        End If

                                                        ' A control matches when DbMisCompleto_get,
                                                        ' upper-cased on both sides, is equal and the
                                                        ' derived name is equal. Example: two selected
                                                        ' controls with DbMis "ab" and "AB" and names "N1"
                                                        ' and "N1" pass. If the second name were "N2", the
                                                        ' flag turns False and the scan stops.
                                                        If ctrl_sel.DbMisCompleto_get.ToUpper <> CurrCtrlDbMisc.ToUpper Or Cname <> CurrCtrlFactoryName Then
                                                            IsSingleControlSelected = False
                                                            Exit Do
                                                        End If
                                                    Case Else

                                                        ' Other selected types use the VarSource factory
                                                        ' name. A calibration-block active control therefore
                                                        ' matches such a control only if its title-derived
                                                        ' name equals that field.
                                                        If ctrl_sel.DbMisCompleto_get.ToUpper <> CurrCtrlDbMisc.ToUpper Or ctrl_sel.VarAddressAndSize.VarSource.FactoryName <> CurrCtrlFactoryName Then
                                                            IsSingleControlSelected = False
                                                            Exit Do
                                                        End If
                                                End Select
                                            End If
                                        Loop

                                    Finally
                                        ' Released in Finally, so the enumerator is disposed even
                                        ' when a property read inside the loop throws.
                                        CtrlColl.Dispose()
                                    End Try

                                    If IsSingleControlSelected = True Then
                                        CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = True
                                    Else
                                        CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                                    End If
                                Else
                                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                                End If
                            Else
                                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                            End If

                        Else
                            CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                        End If
                    Else
                        CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                    End If
                Else
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                End If


                'verifico se sono pronte  tutte le variabili che controllano la visibilita di questa voce 
                'per ora il sottomenu che contiene le voci deve essere dia visibile , ma potrebbe essere che tutte le sue sottovoci non lo siano 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = HasItems()
                ' The whole select submenu and its select-all entry follow HasItems. Sub-items
                ' made visible above only appear when the parent itself is visible.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = HasItems()
                ' With editing on, the select entries are enabled. The hidden-objects entry takes
                ' Enabled from UpdateStackedControls(True). The external-objects entry and
                ' RESIZEWINDOW take it from UpdateOutsideControls, called with False and True
                ' respectively as the second argument. With editing off, all of them are disabled.
                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = True Then
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = True
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = True
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = True

                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = UpdateStackedControls(True)
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = UpdateOutsideControls(True, False)

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = UpdateOutsideControls(True, True)
                Else
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = False
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Enabled = False
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Enabled = False
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = False
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = False

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = False

                End If

                'gestione copy /move puntuale 
                If HasSelection() = False Or MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata = False Then
                    ' No selection, or editing off: undo/redo is refreshed first, then copy,
                    ' delete and reset are disabled. Properties is enabled only with a selection
                    ' on a non-frozen form and without the incompatible mix tested below.
                    Call UpdateUndoRedoMenu()

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = False

                    If HasSelection() = True And MelriZaCommonModule.FormStates(FormIndex).Frozen = False Then
                        ' The incompatible mix is a selected VARIABLE_AND_TEXT_DISPLAY or
                        ' VARIABLE_NUMERIC_DISPLAY together with a selected DIMMI. Example: one
                        ' numeric display plus one DIMMI disables properties. Its caption becomes
                        ' the base phrase, a space, and the incompatible-controls phrase. Numeric
                        ' displays alone keep it enabled with the plain caption.
                        If (IsAnySelectedOfType(Ctrl_Type.VARIABLE_AND_TEXT_DISPLAY) Or IsAnySelectedOfType(Ctrl_Type.VARIABLE_NUMERIC_DISPLAY)) And IsAnySelectedOfType(Ctrl_Type.DIMMI) = True Then
                            'abilito errore su una delle due properties
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                        Else
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = True
                            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                        End If
                    Else
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                    End If
                Else
                    ' Selection with editing on: select-all, the hidden and external selection
                    ' entries and RESIZEWINDOW are recomputed as in the edit-on block above. Move,
                    ' copy, delete and reset are enabled, completing the layout set left disabled
                    ' earlier.
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Enabled = True

                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Enabled = UpdateStackedControls(True)
                    CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Enabled = UpdateOutsideControls(True, False)

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Enabled = UpdateOutsideControls(True, True)

                    'abilito comandi selezionati
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Enabled = True

                    If (IsAnySelectedOfType(Ctrl_Type.VARIABLE_AND_TEXT_DISPLAY) Or IsAnySelectedOfType(Ctrl_Type.VARIABLE_NUMERIC_DISPLAY)) And IsAnySelectedOfType(Ctrl_Type.DIMMI) = True Then
                        'abilito errore su una delle due properties
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing) & " " & AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES_INCOMPATIBLE_CONTROLS", Nothing)
                    Else
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Enabled = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_PROPERTIES", Nothing)
                    End If

                    ' The color item is re-evaluated through ChooseColor for the current
                    ' selection, then UpdateUndoRedoMenu runs as in the other branch.
                    If ChooseColor() = True Then
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = True
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = True
                    Else
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
                    End If

                    Call UpdateUndoRedoMenu()
                End If

                'verifico disponibilità di undo redo in edit 
                If Modified() = False Then
                    ' This runs after both UpdateUndoRedoMenu calls, so an unmodified window
                    ' always ends with undo and redo disabled, whatever that method set.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Enabled = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Enabled = False
                End If

            Case DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE


                ' Calibration mode: the chart item is unchecked. The ordinary add items, the add
                ' and edit separators, undo/redo and the database separator are hidden, while
                ' logging stays visible.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART"), ToolStripMenuItem).Checked = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_TEXT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEASURE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LED").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_POT").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_GAUGE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYADDRESS").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MEMORYDUMP").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_EDIT").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_UNDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_DATABASE").Visible = False

                'abilitazione menu gestione sorvaglianza devo comunque poter attivare log 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Visible = True
                ' Select-all follows HasItems, and the hidden and external entries are hidden. The
                ' submenu's own visibility is set only in the content-dependent branches below.
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = HasItems()
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False

                'solo nel caso in cui la finestra sia vuota si potrà agire dal contest per creare nuove scale 
                If MelriZaCommonModule.FormStates(FormIndex).QuantitaOggettiFinestra = 0 Then

                    ' Empty window (QuantitaOggettiFinestra = 0): curve and map creation follow
                    ' CurveEditingEnabled, and value creation and its separator are shown. Delete,
                    ' the select submenu and both sampling items are hidden.
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = ActiveWindowProvider.CurveEditingEnabled

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = ActiveWindowProvider.CurveEditingEnabled

                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_ADD").Visible = True


                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = True
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = False
                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False


                Else

                    ' Non-empty window: the first control, in the cache's enumeration order, whose
                    ' type is a calibration value or array, CUSTOMDB_VALUELIST or ALARM_VALUELIST
                    ' decides these items, and Exit For ends the search. With mixed types, the
                    ' outcome depends on which matching control is enumerated first. If none
                    ' matches, nothing here changes.
                    For Each cc In MelriZaCommonModule.ControlCache(FormIndex).Values
                        Select Case cc.tipo

                            Case Ctrl_Type.CALIBRATION_VALUE, Ctrl_Type.CALIBRATION_ARRAY
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True
                                'sui controlli visualizzati abilito menu enable 
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = True
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False

                                ' Calibration controls: value creation and delete follow the edit
                                ' switch. Example: with editing on and nothing selected, delete is
                                ' visible but disabled. With editing off, both are disabled.
                                If MelriZaCommonModule.FormStates(FormIndex).Modifica_Abilitata Then
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = True


                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True

                                    If HasSelection() = True Then
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True
                                    Else
                                        ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False
                                    End If

                                Else
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Enabled = False
                                    ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = False
                                End If
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And s_sampling_enabled
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And custom_ctrl_sampling_enabled
                                Exit For

                            Case Ctrl_Type.CUSTOMDB_VALUELIST


                                ' Value-list controls: delete is shown and enabled regardless of
                                ' the edit switch or selection. The switch, the calibration
                                ' creation items, the select submenu and select-all are hidden.
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True


                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True

                                'menu servizio abbinati al controllo operano in modo generico 
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = False
                                ' After resize is hidden, the logging caption is switched to the
                                ' instant-logging phrase. No other branch of this method assigns
                                ' that caption, so later calls in other modes do not restore it.
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                'solo in modalita tuning accesso da manual setpoint
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And s_sampling_enabled
                                ' Only sampling handling can appear for value-list controls; the
                                ' value-list sampling item is hidden in this case.
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False
                                Exit For

                            Case Ctrl_Type.ALARM_VALUELIST


                                ' ALARM_VALUELIST gets exactly the same menu as CUSTOMDB_VALUELIST
                                ' above, including the caption change.
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Visible = True
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_DELETE").Enabled = True


                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEPARATOR_UNDO_REDO").Visible = True

                                'menu servizio abbinati al controllo operano in modo generico 
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ENABLE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONVALUE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONCURVE").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_CALIBRATIONMAP").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT").Visible = False
                                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTALL").Visible = False
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
                                'solo in modalita tuning accesso da manual setpoint
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_LOGENABLE").Text = AppContext.AppContext.LoadPhrase("frmWinEditor", "WINEDITOR_POPUP_INSTANTLOGENABLE", Nothing)
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGHANDLING").Visible = (Not ApplicationRuntime.PollingModule.UseAsyncReads) And s_sampling_enabled
                                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SAMPLINGVALUELIST").Visible = False
                                Exit For

                        End Select
                    Next
                End If

                ' Whatever the window holds, calibration mode hides layout, move, copy and reset.
                ' It also hides the device, factory-name, hidden and external select entries, plus
                ' the chart, sort, properties and color items.
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_MOVE").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_COPY").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESET_PROPERTIES").Visible = False
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYDEVICE").Visible = False
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTBYFACTORYNAME").Visible = False
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False
                CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SEND_TO_CHART").Visible = False

                'voce di sort nascosta 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SORT").Visible = False

                'voce visione proprietà  nascosta 
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_PROPERTIES").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Visible = False
                ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RGBCOLOR").Enabled = False
        End Select


        ' Runs after the mode branch, so its hiding takes precedence in every sub-mode. Any
        ' non-zero ResolveKind hides layout, resize and the hidden and external select entries.
        ' Enabled states set earlier are left untouched.
        If ResolveKind() <> 0 Then
            'sono in modalita editing window , in tale modalita non c'è selezione ne creazione di nuovi oggetti 
            'intanto disabilito tutti gli oggetti possibili 
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGN_SELECTION").Visible = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNX").Visible = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_ALIGNY").Visible = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_REDIM").Visible = False
            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SIZERESET").Visible = False

            ContentPanel.ContextMS.Items("WINEDITOR_POPUP_RESIZEWINDOW").Visible = False
            CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTHIDDENOBJECTSANDMOVE").Visible = False

            CType(ContentPanel.ContextMS.Items("WINEDITOR_POPUP_SELECT"), ToolStripMenuItem).DropDownItems("WINEDITOR_POPUP_SELECTEXTERNALOBJECTSANDMOVE").Visible = False

        End If

    End Sub
End Class
End Namespace
