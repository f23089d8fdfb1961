' Creates the on-screen widgets of a device window from their stored descriptors and routes the
' mouse events of those widgets and their inner parts to a few central handlers. BuildControl
' looks up a CtrlWinClass by key in AppContext.AppState.CtrlWinItems, picks a widget kind from its
' tipo, places it by dividing the stored coordinates by the DPI scale, wires its handlers, and
' registers it in ControlsByKey and Screen.Controls. Handlers on inner parts climb the Parent
' chain to the owning widget and forward to the widget-level handler, which finds the descriptor
' again through CtrlWinKey. Right clicks open OnDisplayModeChanged at a point in the container,
' left clicks select and may start in-place value editing, and double clicks open the settings
' editor. Most entry points first require the window's FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE
' flag, so nothing reacts before the window has fully loaded.
Imports MelriZa
Imports TalvaLor, DorroLio

Namespace DeviceWindows

    Partial Friend Class CalibrationLayout

        Public Sub BuildControl(ByVal KeyIn As String)
            Dim TempCtrlWinClass As New CtrlWinClass
            ' The descriptor for KeyIn is fetched from the shared item collection, and the cast
            ' requires the stored item to be a CtrlWinClass; the widget built below keeps only
            ' KeyIn, and the handlers use it to find this descriptor again.
            TempCtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(KeyIn), CtrlWinClass)
            Dim TempTipoKeytabella As Short = TempCtrlWinClass.tipo
            ' The descriptor's tipo picks the widget kind; the four types in the first Case all
            ' share the same measurement widget.
            Select Case TempTipoKeytabella
                Case enumTipoKEY.KEY_TIPO_IN_MASTER, enumTipoKEY.KEY_TIPO_VIRTUALE, enumTipoKEY.KEY_TIPO_COSTRUTTORE, enumTipoKEY.KEY_TIPO_TSPARAM_REAL
                    '------------------------------------- CONTROLLO TIPO IN
                    Dim Temp As New Controllo_tipo_misura
                    Temp.TabStop = False
                    Temp.CtrlWinKey = KeyIn
                    ' Stored coordinates are divided by the scale factors, with DpiScaleX for the
                    ' horizontal axis and DpiScale for the vertical one; e.g. posx 300 with
                    ' DpiScaleX 1.5 gives Left 200, and posy 151 with DpiScale 2 gives 75.5, which
                    ' CInt rounds to the even value 76.
                    Temp.Left = CInt(TempCtrlWinClass.posx / AppContext2.AppContext.DpiScaleX)
                    Temp.Top = CInt(TempCtrlWinClass.posy / AppContext2.AppContext.DpiScale)
                    ' Mouse events on a child control are not raised on its parent, so every inner
                    ' part gets its own handler; each part handler climbs to this widget through
                    ' Parent and forwards the event.
                    AddHandler Temp.DoubleClick, AddressOf OnMeasureDoubleClick
                    AddHandler Temp.MyTitle.DoubleClick, AddressOf OnMeasureTitleDoubleClick
                    AddHandler Temp.MyValue.DoubleClick, AddressOf OnMeasureValueDoubleClick
                    AddHandler Temp.MyAuxiliaryText.DoubleClick, AddressOf OnMeasureAuxDoubleClick
                    AddHandler Temp.MouseDown, AddressOf OnMeasureMouseDown
                    AddHandler Temp.MyTitle.MouseDown, AddressOf OnValueTitleMouseDown
                    AddHandler Temp.MyValue.MouseDown, AddressOf OnValueMouseDown
                    AddHandler Temp.MyAuxiliaryText.MouseDown, AddressOf OnAuxTextMouseDown
                    ' The widget is stored with KeyIn as its key, the same key used in
                    ' CtrlWinItems, so widget and descriptor can be matched later; adding it to
                    ' Screen.Controls is what puts it on screen.
                    ControlsByKey.Add(Temp, KeyIn)
                    Screen.Controls.Add(Temp)
                Case enumTipoKEY.KEY_TIPO_VARIABILI_DUMP_MEMORY
                    Dim TempMemoryDump As New Controllo_tipo_memorydump
                    TempMemoryDump.TabStop = False
                    TempMemoryDump.CtrlWinKey = KeyIn
                    TempMemoryDump.Left = CInt(TempCtrlWinClass.posx / AppContext2.AppContext.DpiScaleX)
                    TempMemoryDump.Top = CInt(TempCtrlWinClass.posy / AppContext2.AppContext.DpiScale)
                    ' The memory dump title text comes from the descriptor's CustomTitle when the
                    ' widget is built.
                    TempMemoryDump.MyMemoryDumpTitle.Text = TempCtrlWinClass.CustomTitle
                    AddHandler TempMemoryDump.DoubleClick, AddressOf OnMemoryDumpDoubleClick
                    ' The grid and the title sit inside MyLayout, which sits inside the widget;
                    ' the forwarding handlers below rely on exactly this nesting.
                    AddHandler TempMemoryDump.MyLayout.DoubleClick, AddressOf OnLayoutDoubleClick
                    AddHandler TempMemoryDump.MyMemoryDumpTitle.DoubleClick, AddressOf OnMemoryDumpTitleDoubleClick
                    AddHandler TempMemoryDump.MyDump.DoubleClick, AddressOf OnMemoryDumpGridDoubleClick
                    AddHandler TempMemoryDump.MouseDown, AddressOf OnMemoryDumpMouseDown
                    AddHandler TempMemoryDump.MyLayout.MouseDown, AddressOf OnLayoutMouseDown
                    AddHandler TempMemoryDump.MyMemoryDumpTitle.MouseDown, AddressOf OnMemoryDumpTitleMouseDown
                    AddHandler TempMemoryDump.MyDump.MouseDown, AddressOf OnDataGridMouseDown
                    ControlsByKey.Add(TempMemoryDump, KeyIn)
                    Screen.Controls.Add(TempMemoryDump)
                Case enumTipoKEY.KEY_TIPO_IN_POT
                    ' The descriptor's last pot value string is reset to the literal "NONE" each
                    ' time this widget is built, before the widget exists.
                    TempCtrlWinClass.LastF4ValoreBinarioPotComeStringa = "NONE"
                    Dim TempControlloPot As New Controllo_tipo_potenziometro
                    TempControlloPot.TabStop = False
                    TempControlloPot.CtrlWinKey = KeyIn
                    TempControlloPot.Left = CInt(TempCtrlWinClass.posx / AppContext2.AppContext.DpiScaleX)
                    TempControlloPot.Top = CInt(TempCtrlWinClass.posy / AppContext2.AppContext.DpiScale)
                    TempControlloPot.MyPotTitle.Text = TempCtrlWinClass.CustomTitle
                    ' The start text has a unit only when UMisEn is set; e.g. a
                    ' CustomAuxiliaryText of "bar" shows "0.0 bar", otherwise just "0.0".
                    If TempCtrlWinClass.UMisEn Then
                        TempControlloPot.MyValueText = "0.0 " & TempCtrlWinClass.CustomAuxiliaryText
                    Else
                        TempControlloPot.MyValueText = "0.0"
                    End If
                    AddHandler TempControlloPot.DoubleClick, AddressOf OnPotDoubleClick
                    AddHandler TempControlloPot.MyLayout.DoubleClick, AddressOf OnPotLayoutDoubleClick
                    AddHandler TempControlloPot.MySideGrid.DoubleClick, AddressOf OnPotSideGridDoubleClick
                    AddHandler TempControlloPot.MyCursorLayout.DoubleClick, AddressOf OnPotCursorLayoutDoubleClick
                    AddHandler TempControlloPot.MyPotTitle.DoubleClick, AddressOf OnPotTitleDoubleClick
                    AddHandler TempControlloPot.MyValueDisplay.DoubleClick, AddressOf OnPotValueDoubleClick
                    ' MyCursor is cast to Control so that the standard DoubleClick and MouseDown
                    ' events can be attached to it.
                    AddHandler CType(TempControlloPot.MyCursor, Control).DoubleClick, AddressOf OnPotCursorDoubleClick
                    AddHandler TempControlloPot.MouseDown, AddressOf OnPotMouseDown
                    AddHandler TempControlloPot.MyLayout.MouseDown, AddressOf OnPotLayoutMouseDown
                    AddHandler TempControlloPot.MySideGrid.MouseDown, AddressOf OnPotSideGridMouseDown
                    AddHandler TempControlloPot.MyCursorLayout.MouseDown, AddressOf OnPotCursorLayoutMouseDown
                    AddHandler TempControlloPot.MyPotTitle.MouseDown, AddressOf OnPotTitleMouseDown
                    AddHandler TempControlloPot.MyValueDisplay.MouseDown, AddressOf OnPotValueMouseDown
                    AddHandler CType(TempControlloPot.MyCursor, Control).MouseDown, AddressOf OnPotCursorMouseDown

                    ControlsByKey.Add(TempControlloPot, KeyIn)
                    Screen.Controls.Add(TempControlloPot)
                    ' After the pot widget is added, a pending check that DataBinder reports as
                    ' failed clears CheckPending before anything else, then resets the check and
                    ' the gauge settings and shows an exclamation message; because the flag is
                    ' cleared first, later pot widgets built in the same pass do not show the
                    ' message again.
                    If ControlValidation.BitMaskHelper.CheckPending Then
                        If ControlTypes.DataBinder.IsCheckFailed() Then
                            ControlValidation.BitMaskHelper.CheckPending = False
                            ControlValidation.BitMaskHelper.ResetCheck()
                            Gauges.GaugeSettings.Reset()
                            Call MessageServices.MessageBoxService.ShowMessage(AppContext2.AppContext.MessageOwner, AppContext2.AppContext.MessageText, AppContext2.AppContext.MessageTitle, AppContext.AppState.LanguageIndex, MsgBoxStyle.Exclamation, 97, Nothing)
                        End If
                    End If
                Case enumTipoKEY.KEY_TIPO_LED
                    Dim TempLedControl As New Controllo_tipo_led
                    ' The LED's inner color field is set to -1 before the widget is positioned or
                    ' wired.
                    TempLedControl.coloreled_interno = -1
                    TempLedControl.TabStop = False
                    TempLedControl.CtrlWinKey = KeyIn
                    TempLedControl.Left = CInt(TempCtrlWinClass.posx / AppContext2.AppContext.DpiScaleX)
                    TempLedControl.Top = CInt(TempCtrlWinClass.posy / AppContext2.AppContext.DpiScale)
                    AddHandler TempLedControl.MyTitle.DoubleClick, AddressOf OnLedTitleDoubleClick
                    AddHandler TempLedControl.MouseDown, AddressOf OnLedMouseDown
                    AddHandler TempLedControl.MyLed.MouseDown, AddressOf OnLedLampMouseDown
                    AddHandler TempLedControl.DoubleClick, AddressOf OnLedDoubleClick
                    AddHandler TempLedControl.MyLed.DoubleClick, AddressOf OnLedLampDoubleClick
                    AddHandler TempLedControl.MyTitle.MouseDown, AddressOf OnLedTitleMouseDown
                    ControlsByKey.Add(TempLedControl, KeyIn)
                    Screen.Controls.Add(TempLedControl)
                Case enumTipoKEY.KEY_TIPO_STRUMENTO
                    Dim TempGaugeControl As New Controllo_tipo_Gauge
                    TempGaugeControl.TabStop = False
                    TempGaugeControl.CtrlWinKey = KeyIn
                    TempGaugeControl.Left = CInt(TempCtrlWinClass.posx / AppContext2.AppContext.DpiScaleX)
                    TempGaugeControl.Top = CInt(TempCtrlWinClass.posy / AppContext2.AppContext.DpiScale)
                    AddHandler TempGaugeControl.MouseDown, AddressOf OnGaugeMouseDown
                    AddHandler CType(TempGaugeControl.MyGauge, Control).MouseDown, AddressOf OnGaugeDialMouseDown
                    AddHandler TempGaugeControl.DoubleClick, AddressOf OnGaugeDoubleClick
                    AddHandler CType(TempGaugeControl.MyGauge, Control).DoubleClick, AddressOf OnGaugeDialDoubleClick
                    ControlsByKey.Add(TempGaugeControl, KeyIn)
                    Screen.Controls.Add(TempGaugeControl)
                ' A function key has no widget, so this Case is left empty on purpose and nothing
                ' is added for it.
                Case enumTipoKEY.KEY_TIPO_FUNZIONE
                Case Else
                    ' Only the two calibration array types reach a widget here; any other tipo
                    ' falls through and nothing is created.
                    Select Case (TempTipoKeytabella)
                        Case MelriZa.enumTipoKEY.KEY_TIPO_CALIBRATION_ARRAY_OFFSET, MelriZa.enumTipoKEY.KEY_TIPO_CALIBRATION_ARRAY_EXPONENT
                            ' The calibration array gets WindowIndex in its constructor and
                            ' ignores posx and posy: it is pinned at 0,0 and docked to the top,
                            ' and HandleResize(True) runs after it is added so the layout takes it
                            ' into account.
                            Dim TempCalibrationArray As New Controllo_tipo_CalibrationArray(WindowIndex)
                            TempCalibrationArray.CtrlWinKey = KeyIn
                            TempCalibrationArray.Left = 0
                            TempCalibrationArray.Top = 0
                            ' The calibration array reports mouse downs through its own event, not
                            ' through MouseDown, and forwards key presses to OnChildKeyDown
                            ' through KeyDownPre.
                            AddHandler TempCalibrationArray.CalibrationArray_MouseDown_SWFMEA, AddressOf OnCalibrationMouseDown
                            AddHandler TempCalibrationArray.KeyDownPre, AddressOf OnChildKeyDown
                            TempCalibrationArray.Dock = DockStyle.Top
                            ControlsByKey.Add(TempCalibrationArray, KeyIn)
                            Screen.Controls.Add(TempCalibrationArray)
                            HandleResize(True)
                    End Select
            End Select
        End Sub

        ''' <summary>
        ''' The grid's Parent must be the layout panel. Any exception from the cast or from the
        ''' handler chain is swallowed here, so a click on a grid that is not nested as expected
        ''' does nothing.
        ''' </summary>
        Public Sub OnDataGridMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Try
                Call OnLayoutMouseDown(CType(sender, DataGridView).Parent, e)
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' The title panel's Parent is the layout panel, which OnLayoutMouseDown climbs once more
        ''' to reach the dump widget; this path has no Try, so a wrong nesting throws.
        ''' </summary>
        Public Sub OnMemoryDumpTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Call OnLayoutMouseDown(CType(sender, DumpControls.Panels.MemoryDumpPanel).Parent, e)
        End Sub

        ''' <summary>
        ''' The layout panel's Parent must be the Controllo_tipo_memorydump widget, which is the
        ''' sender the widget-level handler casts to.
        ''' </summary>
        Public Sub OnLayoutMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Call OnMemoryDumpMouseDown(CType(sender, TableLayoutPanel).Parent, e)
        End Sub

        ''' <summary>
        ''' Both mouse buttons select the dump; a right click also opens the display mode popup, but
        ''' only selects first when nothing is selected, so an existing multi-selection is kept.
        ''' </summary>
        Public Sub OnMemoryDumpMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If IsEditorReady() = False Then Exit Sub
            Dim TempMyControlloCorrente As Controllo_tipo_memorydump = CType(sender, Controllo_tipo_memorydump)
            Dim TempMyMemoryDumpCollectionKeyin As String = TempMyControlloCorrente.CtrlWinKey
            Dim MyMemoryDumpCorrente As CtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(TempMyMemoryDumpCollectionKeyin), CtrlWinClass)
            Dim Varkeyin As Boolean
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                If CountSelectedControls() = 0 Then
                    ' SELEZIONA controllo corrente
                    OnControlClicked(MyMemoryDumpCorrente)
                End If
                ' verifica se il controllo corrtente è tra quelli selezionati
                Dim TempControllo As New Control
                ' TryGetControl reports in Varkeyin whether a control exists for the key and hands
                ' it back in TempControllo; the popup only appears when it is found.
                Call TryGetControl(MyMemoryDumpCorrente.MyKeyInCollection, Varkeyin, TempControllo)
                If Varkeyin = True Then
                    ' The popup point is the control's Left/Top plus the click offset; e is passed
                    ' on unchanged from child parts, so the offset is relative to the part that
                    ' was clicked, e.g. Left 120 and e.X 15 give x 135.
                    Call OnDisplayModeChanged(sender, TempControllo.Left + e.X, TempControllo.Top + e.Y)
                End If
            Else
                ' SELEZIONA il controllo corrente
                OnControlClicked(MyMemoryDumpCorrente)
            End If
        End Sub

        ''' <summary>
        ''' Double clicks climb the same grid or title to layout to widget chain as mouse downs and
        ''' end in OnMemoryDumpDoubleClick.
        ''' </summary>
        Public Sub OnMemoryDumpGridDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnLayoutDoubleClick(CType(sender, DataGridView).Parent, e)
        End Sub

        Public Sub OnMemoryDumpTitleDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnLayoutDoubleClick(CType(sender, DumpControls.Panels.MemoryDumpPanel).Parent, e)
        End Sub

        Public Sub OnLayoutDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnMemoryDumpDoubleClick(CType(sender, TableLayoutPanel).Parent, e)
        End Sub

        ''' <summary>
        ''' The dump widget's CtrlWinKey leads back to its descriptor, which is handed to
        ''' EditControl to open the settings form.
        ''' </summary>
        Public Sub OnMemoryDumpDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
            ' cerca il controllo che ha lanciato l'evento
            Dim TempMyControlloCorrente = CType(sender, Controllo_tipo_memorydump)
            Dim TempMyMemoryDumpCollectionKeyin As String = TempMyControlloCorrente.CtrlWinKey
            Dim MyMemoryDumpCorrente As CtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(TempMyMemoryDumpCollectionKeyin), CtrlWinClass)
            EditControl(MyMemoryDumpCorrente)
        End Sub

        ''' <summary>
        ''' The settings form opens only once the window is loaded and while in-place value editing
        ''' is not active. With editing disabled it needs a nonzero AccessLevel, and then editing is
        ''' switched on first by ToggleEditMode.
        ''' </summary>
        Public Sub EditControl(ByVal MyMemoryDumpCorrente As CtrlWinClass)
            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
            If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = True Then Exit Sub
            If AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata = False And AppContext.AppState.AccessLevel = 0 Then Exit Sub
            ' The control is selected before RebuildSelection, so the parameter form opens on this
            ' control; the form type passed is the dump variable type, with False.
            If Not (AppContext.AppState.WindowStates(WindowIndex).Modifica_Abilitata) Then Call ToggleEditMode()
            ' seleziona il controllo corrente
            OnControlClicked(MyMemoryDumpCorrente)
            ' apre la form per la modifica delle impostazioni della variabile dump corrente
            Call RebuildSelection(enumFinestraParametri.TYPE_FORM_EDT_VAR_TIPO_DUMP, False)
        End Sub


        ''' <summary>
        ''' The picture's Parent must be a measurement widget. A click counts only when inside the
        ''' command image, tested on each axis separately against half of CommandSize.
        ''' </summary>
        Public Sub OnPictureMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Dim TempMyControlloCorrente As Controllo_tipo_misura = CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura)
            Dim TempMyControlloCorrente_Key_in_collection As String = TempMyControlloCorrente.CtrlWinKey

            Dim MyControloCorrente As CtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(TempMyControlloCorrente_Key_in_collection), CtrlWinClass)

            ' TIPO DI ICONA
            Select Case MyControloCorrente.CommandImage_Type
                ' Type 0 allows CommandSize/2 on both axes, so the accepted area is a square
                ' centred on the picture; e.g. Width 100 and CommandSize 60 accept X from 20 to
                ' 80.
                Case 0
                    ' ICONA TIPO CIRCOLARE
                    If Math.Abs(e.X - CType(sender, PictureBox).Width / 2) > MyControloCorrente.CommandSize / 2 * 1 Then
                        Exit Sub
                    End If
                    If Math.Abs(e.Y - CType(sender, PictureBox).Height / 2) > MyControloCorrente.CommandSize / 2 * 1 Then
                        Exit Sub
                    End If
                ' Every other type narrows the horizontal limit to 0.48 of the half size: with
                ' Width 100 and CommandSize 60 the limit is 14.4, so a click at X 70, 20 from the
                ' centre, is ignored.
                Case Else
                    ' ICONA TIPO RETTANGOLARE
                    If Math.Abs(e.X - CType(sender, PictureBox).Width / 2) > MyControloCorrente.CommandSize / 2 * (0.48#) Then
                        Exit Sub
                    End If
                    If Math.Abs(e.Y - CType(sender, PictureBox).Height / 2) > MyControloCorrente.CommandSize / 2 * 1 Then
                        Exit Sub
                    End If
            End Select

            ' A left click inside the image sends the command. Clicks inside the image with either
            ' button are then handled as a normal click on the widget, while clicks outside are
            ' dropped before both steps.
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' TASTO SINISTRO
                ' invio comando
                Call ToggleCommand(MyControloCorrente)
            End If
            Call OnMeasureMouseDown(CType(sender, PictureBox).Parent, e)
        End Sub

        ''' <summary>
        ''' A command is written only when the window is loaded, the window manager is neither busy
        ''' nor closing, writing is permitted, MainVariable is set, the last read succeeded and the
        ''' descriptor has commands enabled.
        ''' </summary>
        Public Sub ToggleCommand(ByVal MyControloCorrente As CtrlWinClass)

            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
            If Common.WindowManager.IsBusy = True Then Exit Sub
            If Common.WindowManager.IsClosing = True Then Exit Sub
            If Permissions.EditPermissions.CanWrite = False Then Exit Sub
            If AppContext.AppState.MainVariable = False Then Exit Sub
            If MyControloCorrente.RisultatoUltimaLettura = False Then Exit Sub
            If MyControloCorrente.CommandEnabled = True Then
                ' An in-place value edit still open is ended before the command is written.
                If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = True Then
                    Call EndValueEdit()
                End If

                ' An empty BitSequence selects a whole-value write of CommandValue_OFF or
                ' CommandValue_ON. Otherwise the bits are switched through ApplyBitMask, with OFF
                ' or ON chosen by LastAssignedSwitchStatus; any other status writes nothing.
                If MyControloCorrente.BitSequence = "" Then
                    ' TIPO NORMALE
                    Dim TempValueToWrite As String
                    Dim TempBinaryVatueToWrite As String = "" ' init
                    If MyControloCorrente.LastAssignedSwitchStatus = swONOFF.STATUS_OFF Then
                        TempValueToWrite = MyControloCorrente.CommandValue_OFF
                        Call WriteValue(MyControloCorrente, TempValueToWrite)
                    ElseIf MyControloCorrente.LastAssignedSwitchStatus = swONOFF.STATUS_ON Then
                        TempValueToWrite = MyControloCorrente.CommandValue_ON
                        Call WriteValue(MyControloCorrente, TempValueToWrite)
                    Else
                        ' DO NOTHING
                    End If
                Else
                    ' TIPO BINARIO
                    Dim TempBitSequenceToWrite As String = MyControloCorrente.BitSequence
                    If MyControloCorrente.LastAssignedSwitchStatus = swONOFF.STATUS_OFF Then
                        Call ApplyBitMask(MyControloCorrente, TempBitSequenceToWrite, BitOperation.SwitchOff)
                    ElseIf MyControloCorrente.LastAssignedSwitchStatus = swONOFF.STATUS_ON Then
                        Call ApplyBitMask(MyControloCorrente, TempBitSequenceToWrite, BitOperation.SwitchOn)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' The title TextBox's Parent must be the measurement widget; the value and auxiliary text
        ''' handlers below forward in the same way.
        ''' </summary>
        Public Sub OnValueTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Call OnMeasureMouseDown(CType(sender, TextBox).Parent, e)
        End Sub

        Public Sub OnAuxTextMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Call OnMeasureMouseDown(CType(sender, TextBox).Parent, e)
        End Sub


        Public Sub OnValueMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            Call OnMeasureMouseDown(CType(sender, TextBox).Parent, e)
        End Sub

        ''' <summary>
        ''' The title TextBox's Parent must be the LED widget, which is handed to OnLedMouseDown.
        ''' </summary>
        Public Sub OnLedTitleMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Call OnLedMouseDown(CType(sender, TextBox).Parent, e)
        End Sub


        ''' <summary>
        ''' Only a right click on the calibration array acts: it opens the display mode popup at the
        ''' array's Left/Top plus the click offset, without changing the selection.
        ''' </summary>
        Public Sub OnCalibrationMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If IsEditorReady() = False Then Exit Sub
            If e.Button = Windows.Forms.MouseButtons.Right Then
                ' MOSTRA REAL TIME EDIT
                Dim TempGrid As Control = sender
                Call OnDisplayModeChanged(sender, TempGrid.Left + e.X, TempGrid.Top + e.Y)
            End If
        End Sub

        ''' <summary>
        ''' Measurement widgets reach here directly or through their title, value and auxiliary text
        ''' parts and the command picture; the CtrlWinKey of the widget leads back to its
        ''' descriptor.
        ''' </summary>
        Public Sub OnMeasureMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
            ' cerca il controllo che ha lanciato l'evento

            Dim TempMyControlloCorrente As Controllo_tipo_misura = CType(sender, Controllo_tipo_misura)
            Dim TempMyControlloCorrente_Key_in_collection As String = TempMyControlloCorrente.CtrlWinKey

            Dim MyControloCorrente As CtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(TempMyControlloCorrente_Key_in_collection), CtrlWinClass)
            Dim Varkeyin As Boolean

            ' PUNTA VERSO IL TIPO DI MOUSE BUTTON
            If e.Button = Windows.Forms.MouseButtons.Right Then

                ' TASTO DESTRO

                If CountSelectedControls() = 0 Then
                    ' SELEZIONA controllo corrente
                    OnControlClicked(MyControloCorrente)
                End If
                ' verifica se il controllo corrtente è tra quelli selezionati
                Dim TempControllo As New Control
                Call TryGetControl(MyControloCorrente.MyKeyInCollection, Varkeyin, TempControllo)
                If Varkeyin = True Then
                    Call OnDisplayModeChanged(sender, TempControllo.Left + e.X, TempControllo.Top + e.Y)
                End If


            Else

                ' TASTO SINISTRO

                If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = True Then
                    ' verifica se è il solito controllo
                    If EditedControl.MyKeyInCollection = MyControloCorrente.MyKeyInCollection Then Exit Sub
                    Call EndValueEdit()
                    If CanEditDirectly(MyControloCorrente) Then
                        ' SCRIVI NEL CONTROLLO
                        Call BeginValueEdit(MyControloCorrente)
                    End If
                End If

                ' seleziona il controllo corrente
                OnControlClicked(MyControloCorrente)

            End If

        End Sub

        Public Sub OnMeasureTitleDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnMeasureDoubleClick(CType(sender, TextBox).Parent, e)
        End Sub

        Public Sub OnMeasureAuxDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnMeasureDoubleClick(CType(sender, TextBox).Parent, e)
        End Sub

        Public Sub OnLedTitleDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            Call OnLedDoubleClick(CType(sender, TextBox).Parent, e)
        End Sub

        Public Sub OnMeasureValueDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Dim TempMyControlloCorrente = CType(sender, TextBox).Parent
            Dim TempMyControlloCorrente_Key_in_collection As String = CType(TempMyControlloCorrente, Controllo_tipo_misura).CtrlWinKey
            Dim MyControloCorrente As CtrlWinClass = CType(AppContext.AppState.CtrlWinItems.Item(TempMyControlloCorrente_Key_in_collection), CtrlWinClass)
            Call RequestEdit(MyControloCorrente)
        End Sub

        ''' <summary>
        ''' Direct in-place editing needs the window loaded and not Frozen, edit and write
        ''' permission, an idle window manager that is not closing, MainVariable set, a successful
        ''' last read and commands disabled.
        ''' </summary>
        Public Function CanEditDirectly(ByVal MyControloCorrente As CtrlWinClass) As Boolean
            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Return False
            If AppContext.AppState.WindowStates(WindowIndex).Frozen Then Return False
            If Permissions.EditPermissions.CanEdit = False Then Return False
            If Common.WindowManager.IsBusy = True Then Return False
            If Common.WindowManager.IsClosing = True Then Return False
            If Permissions.EditPermissions.CanWrite = False Then Return False
            If AppContext.AppState.MainVariable = False Then Return False
            If MyControloCorrente.RisultatoUltimaLettura = False Then Return False
            If MyControloCorrente.CommandEnabled = True Then Return False
            ' Only virtual, constructor and real TSPARAM types with an empty BitSequence qualify;
            ' KEY_TIPO_IN_MASTER shares the measurement widget but always returns False, as does
            ' any bit-mapped value.
            Select Case MyControloCorrente.tipo
                Case enumTipoKEY.KEY_TIPO_VIRTUALE, enumTipoKEY.KEY_TIPO_COSTRUTTORE, enumTipoKEY.KEY_TIPO_TSPARAM_REAL
                    '------------------------------------- CONTROLLO TIPO IN
                    If MyControloCorrente.BitSequence = "" Then
                        ' TIPO NORMALE selezionabile
                        Return True
                    End If
                Case Else
                    Return False
            End Select
            ' Reached by the qualifying types when BitSequence is not empty.
            Return False
        End Function

        ''' <summary>
        ''' A double click on the value starts an in-place edit when none is active and
        ''' CanEditDirectly allows it; otherwise it falls back to the settings form through
        ''' EditIfNotNull.
        ''' </summary>
        Public Sub RequestEdit(ByVal MyControloCorrente As CtrlWinClass)
            If AppContext.AppState.WindowStates(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE = False Then Exit Sub
            If AppContext.AppState.WindowStates(WindowIndex).Frozen = True Then Exit Sub
            If Permissions.EditPermissions.CanEdit = False Then Exit Sub
            If Common.WindowManager.IsBusy = True Then Exit Sub
            If Common.WindowManager.IsClosing = True Then Exit Sub
            If AppContext.AppState.WindowStates(WindowIndex).EditFreedomFlag = False And CanEditDirectly(MyControloCorrente) Then
                ' SCRIVI NEL CONTROLLO
                Call BeginValueEdit(MyControloCorrente)
            Else
                ' SELEZIONA IL CONTROLLO
                Call EditIfNotNull(MyControloCorrente)
            End If

        End Sub

        ''' <summary>
        ''' A null descriptor is skipped here, because EditControl reads no null check of its own
        ''' before selecting.
        ''' </summary>
        Public Sub EditIfNotNull(ByVal MyControloCorrente As CtrlWinClass)
            If IsNothing(MyControloCorrente) = False Then
                EditControl(MyControloCorrente)
            End If
        End Sub

        ''' <summary>
        ''' Title and auxiliary text double clicks end here and always open the settings form,
        ''' unlike a value double click, which tries in-place editing first through RequestEdit.
        ''' </summary>
        Public Sub OnMeasureDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
            ' cerca il controllo che ha lanciato l'evento
            Dim TempMyControlloCorrente As CtrlWinClass = Nothing
            TempMyControlloCorrente = CType(AppContext.AppState.CtrlWinItems.Item(CType(sender, Controllo_tipo_misura).CtrlWinKey), CtrlWinClass)
            ' A lookup that yields Nothing ends the handler without opening anything.
            If IsNothing(TempMyControlloCorrente) Then Exit Sub
            Call EditControl(TempMyControlloCorrente)
        End Sub

    End Class

End Namespace
