' Routes keyboard and mouse input in the display editor to the item it belongs to, and builds the
' command picture box of measure controls. MovePointerByKey steps the gauge pointer of one
' selected potentiometer. Each MouseDown and Click handler first climbs the Parent chain from the
' child control that was pressed up to the hosting control. It then resolves that control's
' CtrlWinKey to a CtrlWinClass and either selects it or raises a popup at the press point. Most
' handlers share the FormStates(FormIndex) loaded flag as a gate, and read ControlCache(FormIndex)
' and ControlsByKey for the current form.
Imports App.DeviceStatus
Imports App.KnobControl
Imports PotentiometerCalibration
Imports MelriZaCommon
Imports TalvaLor
Imports CalneZa.CommonModuleAC
Imports MelriZa
Imports BRISATIX3StateControl
Imports DevComponents.Instrumentation

Namespace DisplayEditor
Partial Friend Class DisplayController

    ''' <summary>
    ''' Index into FormStates and ControlCache for the form this editor belongs to.
    ''' </summary>
    ''' <summary>
    ''' Looked up by CtrlWinClass.MyKeyInCollection to reach the hosted control.
    ''' </summary>

    '----------------------------------------------------------------------------------------------------------
    Sub MovePointerByKey(ByVal KKey As Integer)
        ' Moves the pointer of the selected potentiometer's gauge on Add, Subtract, PageUp or
        ' PageDown. Add and Subtract use one step size and PageUp and PageDown use another, and
        ' both pointers of the scale are kept equal after each move. Any other key falls through
        ' the Select Case and does nothing.
        Dim ItemInCollection As CtrlWinClass
        ' Keys are ignored until FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE is set for this form, so
        ' nothing is read from a half-built cache.
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = True Then
            Dim TempGauge As New DevComponents.Instrumentation.GaugeControl
            Dim bSelected As Boolean
            Dim NumSel As Integer = 0
            Dim ItemInCollectionSel As New CtrlWinClass
            ' Acts only when exactly one item is selected and that item has tipo 6. A second
            ' selected item clears bSelected and ends the scan, and a single selected item of any
            ' other tipo leaves bSelected False.
            For Each ItemInCollection In ControlCache(FormIndex).Values
                If ItemInCollection.Selected Then
                    NumSel = NumSel + 1
                    If NumSel > 1 Then
                        bSelected = False
                        Exit For
                    ElseIf ItemInCollection.tipo = 6 Then
                        bSelected = True
                        ItemInCollectionSel = ItemInCollection
                    End If
                End If
            Next
            If bSelected = True Then
                bSelected = False
                ' Items whose DtbELFVarType is 3 keep their pointer unchanged.
                If ItemInCollectionSel.DtbELFVarType <> 3 Then
                    Try
                        ' The hosted control is found through ControlsByKey under the item's
                        ' MyKeyInCollection. If the lookup or the cast to
                        ' Controllo_tipo_potenziometro throws, the message is printed and the key
                        ' press is dropped.
                        TempGauge = CType(ControlsByKey(ItemInCollectionSel.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                        Exit Sub
                    End Try
                    Dim ActSrcValue As Double
                    Dim MinSrcValue As Double

                    ' ComputeKnobStep receives the form index, the item and the two step
                    ' variables. ActSrcValue is then used as the Add/Subtract step and MinSrcValue
                    ' as the PageUp/PageDown step.
                    Call KnobController.ComputeKnobStep(FormIndex, ItemInCollectionSel, ActSrcValue, MinSrcValue)

                    Select Case KKey
                        Case Keys.Add
                            ' Add moves only if the rounded result stays within the rounded
                            ' MaxValue. Otherwise it leaves the pointer where it is. For example,
                            ' at 95 with a step of 10 and a maximum of 100, the sum 105 fails the
                            ' test and the pointer stays at 95.
                            If RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value + ActSrcValue) <= RoundToLong(TempGauge.LinearScales.Item(0).MaxValue) Then

                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value + ActSrcValue
                                ' The InitialState pointer is copied from the InitialMode pointer
                                ' after every move, so the two always show the same value.
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            End If

                        Case Keys.Subtract
                            ' Subtract follows the same rule against the rounded MinValue, so a
                            ' step that would fall below the minimum is refused rather than
                            ' shortened.
                            If RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value - ActSrcValue) >= RoundToLong(TempGauge.LinearScales.Item(0).MinValue) Then

                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value - ActSrcValue
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            End If

                        Case Keys.PageUp
                            ' Unlike Add, PageUp clamps instead of refusing. At 95 with
                            ' MinSrcValue 10 and a maximum of 100, 105 exceeds 100, so the ElseIf
                            ' sets the pointer to RoundToLong(MaxValue), which is 100.
                            If RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value + MinSrcValue) <= RoundToLong(TempGauge.LinearScales.Item(0).MaxValue) Then
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value + MinSrcValue
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            ElseIf RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value + MinSrcValue) > RoundToLong(TempGauge.LinearScales.Item(0).MaxValue) Then
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = RoundToLong(TempGauge.LinearScales.Item(0).MaxValue)
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            End If

                        Case Keys.PageDown
                            ' PageDown mirrors PageUp. A step past the minimum sets the pointer to
                            ' RoundToLong(MinValue), so at 5 with a step of 10 and a minimum of 0
                            ' the pointer lands on 0.
                            If RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value - MinSrcValue) >= RoundToLong(TempGauge.LinearScales.Item(0).MinValue) Then
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value - MinSrcValue
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            ElseIf RoundToLong(TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value - MinSrcValue) < RoundToLong(TempGauge.LinearScales.Item(0).MinValue) Then
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value = RoundToLong(TempGauge.LinearScales.Item(0).MinValue)
                                TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialState).Value = TempGauge.LinearScales.Item(0).Pointers.Item(CalibrationTableTools.InitialMode).Value
                            End If
                    End Select
                End If

            End If
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------
    Sub HandleGaugeMouseDown(sender As Object, e As MouseEventArgs)
        ' Handles a press on the gauge inside a potentiometer. It does nothing before the form is
        ' fully loaded or while HasEnabledWriters returns True.
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then
            Exit Sub
        End If
        If HasEnabledWriters() Then
            Exit Sub
        End If

        ' The gauge sits two TableLayoutPanels deep, so its third ancestor must be the
        ' Controllo_tipo_potenziometro. A different nesting makes one of these conversions throw.
        Dim MyGauge As DevComponents.Instrumentation.GaugeControl = sender
        Dim TableParent As TableLayoutPanel = MyGauge.Parent
        Dim TableParent_1 As TableLayoutPanel = TableParent.Parent
        Dim ctrl As Controllo_tipo_potenziometro = CType(TableParent_1.Parent, Controllo_tipo_potenziometro)

        Dim KeyofMySender As String = ctrl.CtrlWinKey
        Dim CtrlItem As CtrlWinClass
        Dim TempExists As Boolean
        ' The editor item is found by the control's CtrlWinKey, which is the same lookup every
        ' handler below uses.
        CtrlItem = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' e.X and e.Y are relative to the pressed child, so the potentiometer's Left and Top
            ' are added to give the popup a position in the potentiometer's parent.
            Dim xpos As Integer = ctrl.Left + e.X
            Dim ypos As Integer = ctrl.Top + e.Y
            Call RaisePopupRequest(sender, xpos, ypos)

        Else
            Dim ItemInCollection As CtrlWinClass = CtrlItem
            ' Any button other than the right one selects the item, without a check of how many
            ' items are already selected.
            Call SelectControl(ItemInCollection)
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardTextBoxMouseDown(sender As Object, e As MouseEventArgs)
        ' A TextBox press is passed up as if it came from its parent panel. ForwardPanelMouseDown
        ' climbs one more level, and EditorIndicator_MouseDown climbs one more, ending at the
        ' potentiometer.
        Call ForwardPanelMouseDown(CType(sender, System.Windows.Forms.TextBox).Parent, e)
    End Sub

    '----------------------------------------------------------------------------------------------------------

    Sub ForwardLabelMouseDown(sender As Object, e As MouseEventArgs)
        ' A LabelX press takes the same route as the TextBox, starting at the label's parent
        ' panel.
        Call ForwardPanelMouseDown(CType(sender, DevComponents.DotNetBar.LabelX).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardPanelMouseDown(sender As Object, e As MouseEventArgs)
        ' The panel's parent must itself be a TableLayoutPanel, because EditorIndicator_MouseDown
        ' casts it to one.
        Call EditorIndicator_MouseDown(CType(sender, TableLayoutPanel).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardGridMouseDown(sender As Object, e As MouseEventArgs)
        ' The grid sits one level shallower than the TextBox and label, so its parent goes
        ' straight to EditorIndicator_MouseDown.
        Call EditorIndicator_MouseDown(CType(sender, DataGridView).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub EditorIndicator_MouseDown(sender As Object, e As MouseEventArgs)
        ' The last panel's parent must be a Controllo_tipo_potenziometro, because
        ' HandlePotentiometerMouseDown casts its sender to that type.
        Call HandlePotentiometerMouseDown(CType(sender, TableLayoutPanel).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub HandlePotentiometerMouseDown(sender As Object, e As MouseEventArgs)
        ' CanHandleMouse gates this handler and the LED, three-state and gauge handlers below. The
        ' Click handlers check only the loaded flag.
        If Not CanHandleMouse() Then
            Exit Sub
        End If
        Dim KeyofMySender As String = CType(sender, Controllo_tipo_potenziometro).CtrlWinKey
        Dim CtrlItem As CtrlWinClass
        Dim TempExists As Boolean
        CtrlItem = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)
        If e.Button = Windows.Forms.MouseButtons.Right Then

            ' When nothing is selected, a right press first runs SelectControl on the
            ' pressed control and then raises the menu.
            If CountSelected() = 0 Then
                Call SelectControl(CtrlItem)
            End If

            Dim locControl As Control
            locControl = New Control
            Dim IsExisting As Boolean

            ' The control to place the menu against is looked up again by MyKeyInCollection. If
            ' TryGetControl reports that it does not exist, no popup is raised.
            Call TryGetControl(CtrlItem.MyKeyInCollection, IsExisting, locControl)

            If IsExisting = True Then
                ' The offset comes from the looked-up control rather than the sender, so the menu
                ' position depends on that control's Left and Top.
                Dim xpos As Integer = locControl.Left + e.X
                Dim ypos As Integer = locControl.Top + e.Y
                Call RaisePopupRequest(sender, xpos, ypos)
            End If
        Else
            ' Windows Forms raises MouseDown before Click, so a left press runs
            ' SelectControl here and then LeftClickMouseOperation in the matching Click
            ' handler.
            Dim ItemInCollection As CtrlWinClass = CtrlItem
            Call SelectControl(ItemInCollection)
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardLedMouseDown(sender As Object, e As MouseEventArgs)
        ' The LED's PictureBox is a direct child of the Controllo_tipo_led, so one Parent step
        ' reaches the control.
        Call HandleLedMouseDown(CType(sender, PictureBox).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub HandleLedMouseDown(sender As Object, e As MouseEventArgs)
        If Not CanHandleMouse() Then
            Exit Sub
        End If
        ' The LED handler follows the potentiometer's steps: a right press selects when nothing is
        ' selected and then raises the popup, and any other press selects.
        Dim KeyofMySender As String = CType(sender, Controllo_tipo_led).CtrlWinKey
        Dim CtrlItem As CtrlWinClass
        Dim TempExists As Boolean
        CtrlItem = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then
                Call SelectControl(CtrlItem)
            End If
            Dim locControl As Control
            locControl = New Control
            Dim IsExisting As Boolean
            Call TryGetControl(CtrlItem.MyKeyInCollection, IsExisting, locControl)
            If IsExisting = True Then
                Dim xpos As Integer = locControl.Left + e.X
                Dim ypos As Integer = locControl.Top + e.Y
                Call RaisePopupRequest(sender, xpos, ypos)
            End If
        Else
            Dim ItemInCollection As CtrlWinClass = CtrlItem
            Call SelectControl(ItemInCollection)
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub Controllo_tipo_3STATEMdown(sender As Object, e As MouseEventArgs)
        If Not CanHandleMouse() Then
            Exit Sub
        End If
        ' The three-state control raises MouseDown itself, so the sender is cast directly with no
        ' Parent step.
        Dim KeyofMySender As String = CType(sender, ECT3StateControl.ThreeState).CtrlWinKey
        Dim CtrlItem As CtrlWinClass
        Dim TempExists As Boolean
        CtrlItem = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then
                Call SelectControl(CtrlItem)
            End If
            Dim locControl As Control
            locControl = New Control
            Dim IsExisting As Boolean
            Call TryGetControl(CtrlItem.MyKeyInCollection, IsExisting, locControl)
            If IsExisting = True Then
                Dim xpos As Integer = locControl.Left + e.X
                Dim ypos As Integer = locControl.Top + e.Y
                Call RaisePopupRequest(sender, xpos, ypos)
            End If
        Else
            Dim ItemInCollection As CtrlWinClass = CtrlItem
            Call SelectControl(ItemInCollection)
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub Gauge_MtypeMdown(sender As Object, e As MouseEventArgs)
        ' The GaugeControl's parent must be a Controllo_tipo_Gauge, because
        ' HandleGaugeMouseDownFromChild casts its sender to that type.
        Call HandleGaugeMouseDownFromChild(CType(sender, GaugeControl).Parent, e)
    End Sub

    '----------------------------------------------------------------------------------------------------------

    Sub HandleGaugeMouseDownFromChild(sender As Object, e As MouseEventArgs)
        If Not CanHandleMouse() Then
            Exit Sub
        End If
        ' Same right-press and other-press flow as the potentiometer handler, keyed by the gauge
        ' control's CtrlWinKey.
        Dim KeyofMySender As String = CType(sender, Controllo_tipo_Gauge).CtrlWinKey
        Dim CtrlItem As CtrlWinClass
        Dim TempExists As Boolean
        CtrlItem = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)

        If e.Button = Windows.Forms.MouseButtons.Right Then
            If CountSelected() = 0 Then
                Call SelectControl(CtrlItem)
            End If
            Dim locControl As Control
            locControl = New Control
            Dim IsExisting As Boolean
            Call TryGetControl(CtrlItem.MyKeyInCollection, IsExisting, locControl)
            If IsExisting = True Then
                Dim xpos As Integer = locControl.Left + e.X
                Dim ypos As Integer = locControl.Top + e.Y
                Call RaisePopupRequest(sender, xpos, ypos)
            End If
        Else
            Dim ItemInCollection As CtrlWinClass = CtrlItem
            Call SelectControl(ItemInCollection)
        End If
    End Sub

    '----------------------------------------------------------------------------------------------------------

    Sub ForwardGaugeClick(sender As Object, e As EventArgs)
        ' Click events climb the same chain as MouseDown. The gauge goes to its panel, then the
        ' outer panel, then the potentiometer, and ends in HandlePotentiometerClick.
        Call TableLayoutPanel_MClick(CType(sender, GaugeControl).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardTextBoxClick(sender As Object, e As EventArgs)
        Call TableLayoutPanel_MClick(CType(sender, System.Windows.Forms.TextBox).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardLabelClick(sender As Object, e As EventArgs)
        Call TableLayoutPanel_MClick(CType(sender, DevComponents.DotNetBar.LabelX).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub TableLayoutPanel_MClick(sender As Object, e As EventArgs)
        ' The sender must be a TableLayoutPanel whose parent is also a TableLayoutPanel, because
        ' EditorIndicator_Click casts it to one.
        Call EditorIndicator_Click(CType(sender, TableLayoutPanel).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardGridClick(sender As Object, e As EventArgs)
        Call EditorIndicator_Click(CType(sender, DataGridView).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub EditorIndicator_Click(sender As Object, e As EventArgs)
        Call HandlePotentiometerClick(CType(sender, TableLayoutPanel).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub HandlePotentiometerClick(sender As Object, e As EventArgs)
        ' Click carries no button, so every click that reaches here selects the item. The only
        ' gate is the loaded flag, not CanHandleMouse or HasEnabledWriters.
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then
            Exit Sub
        End If

        Dim KeyofMySender As String = CType(sender, Controllo_tipo_potenziometro).CtrlWinKey
        Dim TempExists As Boolean
        Dim ItemInCollection As CtrlWinClass = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)
        Call SelectControl(ItemInCollection)

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub ForwardLedClick(sender As Object, e As EventArgs)
        ' The LED PictureBox's Click goes one level up to the Controllo_tipo_led.
        Call HandleLedClick(CType(sender, PictureBox).Parent, e)
    End Sub

    '----------------------------------------------------------------------------------------------------------

    Sub HandleLedClick(sender As Object, e As EventArgs)
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then
            Exit Sub
        End If
        Dim KeyofMySender As String = CType(sender, Controllo_tipo_led).CtrlWinKey
        Dim TempExists As Boolean
        Dim ItemInCollection As CtrlWinClass = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)

        Call SelectControl(ItemInCollection)

    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub Controllo_tipo_3STATEMClick(sender As Object, e As EventArgs)
        ' The three-state control raises Click itself and selects its item once the form is
        ' loaded.
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then
            Exit Sub
        End If
        Dim KeyofMySender As String = CType(sender, ECT3StateControl.ThreeState).CtrlWinKey
        Dim TempExists As Boolean
        Dim ItemInCollection As CtrlWinClass = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)
        Call SelectControl(ItemInCollection)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub OnGaugeMouseDownEvent(sender As Object, e As MouseEventArgs)
        ' The gauge inside a Controllo_tipo_Gauge: its parent is the control.
        Call HandleGaugeMouseDownFromChild(CType(sender, GaugeControl).Parent, e)
    End Sub

    Sub ForwardGaugeClickToHandler(sender As Object, e As EventArgs)
        ' Click on the gauge of a Controllo_tipo_Gauge goes one level up to the control.
        Call GaugeMtype_Click(CType(sender, GaugeControl).Parent, e)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Sub GaugeMtype_Click(sender As Object, e As EventArgs)
        If FormStates(FormIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then
            Exit Sub
        End If
        Dim KeyofMySender As String = CType(sender, Controllo_tipo_Gauge).CtrlWinKey
        Dim TempExists As Boolean
        Dim ItemInCollection As CtrlWinClass = CalibrationTools.FindControlByKey(KeyofMySender, TempExists)
        Call SelectControl(ItemInCollection)
    End Sub
    '----------------------------------------------------------------------------------------------------------

    Function CreateCommandPictureBox(ByVal MyTpctm As Controllo_tipo_misura, ByVal MyCtrlParent As CtrlWinClass) As PictureBox

        ' Returns the command PictureBox at CommandIndex, creating it or resizing it as needed.
        ' When Controls.Count equals CommandIndex, Add appends at exactly that index, so the new
        ' box can be read back by index.
        If MyTpctm.Controls.Count = MyTpctm.CommandIndex Then
            MyTpctm.Controls.Add(New PictureBox)
            Dim MyCtrImgOn As PictureBox = MyTpctm.Controls(MyTpctm.CommandIndex)

            MyCtrImgOn.Anchor = AnchorStyles.None
            MyCtrImgOn.Cursor = System.Windows.Forms.Cursors.Default
            MyCtrImgOn.SizeMode = PictureBoxSizeMode.Zoom

            MyCtrImgOn.TabStop = False
            MyCtrImgOn.Visible = True

            ' Only a newly created box gets the MouseDown handler, so later calls do not attach it
            ' a second time.
            AddHandler MyCtrImgOn.MouseDown, AddressOf OnCommandImageMouseDown
        Else
            ' When the index is already taken, the child there must be a PictureBox and Count must
            ' exceed CommandIndex. Height is set to CommandSize, and width follows the aspect
            ' ratio of the image chosen by CommandImage_Type. A type other than 0 or 1 leaves the
            ' width unchanged.
            If MyCtrlParent.CommandSizeIsDefined = False Then
                Dim MyCtrImgOn As PictureBox = MyTpctm.Controls(MyTpctm.CommandIndex)
                MyCtrImgOn.Height = MyCtrlParent.CommandSize
                Select Case MyCtrlParent.CommandImage_Type
                    Case 0
                        ' For example, with a CommandSize of 32 and an image 64 wide and 48 high,
                        ' the width is CInt(32 × 64 / 48), which is CInt(42.67), or 43.
                        MyCtrImgOn.Width = CInt(MyCtrImgOn.Height * (My.Resources.pressedQ.Width / My.Resources.pressedQ.Height))
                    Case 1
                        MyCtrImgOn.Width = CInt(MyCtrImgOn.Height * (My.Resources.qon.Width / My.Resources.qon.Height))
                End Select

                MyCtrlParent.CommandSizeIsDefined = True
            Else
                Dim MyCtrImgOn As PictureBox = MyTpctm.Controls(MyTpctm.CommandIndex)
                MyCtrImgOn.Height = MyCtrlParent.CommandSize
                Select Case MyCtrlParent.CommandImage_Type
                    Case 0
                        ' Once CommandSizeIsDefined is True, the width is assigned only when the
                        ' computed value differs, so an unchanged size causes no reassignment.
                        If MyCtrImgOn.Width <> CInt(MyCtrImgOn.Height * (My.Resources.pressedQ.Width / My.Resources.pressedQ.Height)) Then MyCtrImgOn.Width = CInt(MyCtrImgOn.Height * (My.Resources.pressedQ.Width / My.Resources.pressedQ.Height))
                    Case 1
                        If MyCtrImgOn.Width <> CInt(MyCtrImgOn.Height * (My.Resources.qon.Width / My.Resources.qon.Height)) Then MyCtrImgOn.Width = CInt(MyCtrImgOn.Height * (My.Resources.qon.Width / My.Resources.qon.Height))
                End Select
            End If
        End If

        ' A box created on this call is returned at its default size. It is sized only on a later
        ' call, when the index is already taken.
        Return MyTpctm.Controls(MyTpctm.CommandIndex)
    End Function

    '----------------------------------------------------------------------------------------------------------

    Sub UpdateCommandVisibility(ByVal MyCNtrlItem As CtrlWinClass)
        Dim TempExists As Boolean
        ' The measure control is found by the item's MyKeyInCollection, and CommandEnabled decides
        ' whether its command box is shown or removed.
        Dim AACtrlsndFREQ As Controllo_tipo_misura = GetMeasureControl(MyCNtrlItem.MyKeyInCollection, TempExists)

        If MyCNtrlItem.CommandEnabled = True Then

            ' Enabling goes through CreateCommandPictureBox, so a first call creates the box and
            ' later calls resize it to the current CommandSize before it is made visible.
            Dim mycontrImageON As PictureBox = CreateCommandPictureBox(AACtrlsndFREQ, MyCNtrlItem)
            mycontrImageON.Visible = True
        Else
            ' The box is removed only when it is the last child, at CommandIndex. If more children
            ' follow it, nothing is removed. RemoveAt detaches the box, which is then disposed.
            If AACtrlsndFREQ.Controls.Count = AACtrlsndFREQ.CommandIndex + 1 Then
                Dim RemovedBox As Control = AACtrlsndFREQ.Controls(AACtrlsndFREQ.CommandIndex)
                AACtrlsndFREQ.Controls.RemoveAt(AACtrlsndFREQ.CommandIndex)
                RemovedBox.Dispose()
            End If
        End If

    End Sub
    '----------------------------------------------------------------------------------------------------------


End Class
End Namespace
