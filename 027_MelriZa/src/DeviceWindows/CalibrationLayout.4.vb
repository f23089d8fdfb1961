' Lets the user work with the controls hosted in a calibration window: the keyboard moves a single
' selected potentiometer gauge, mouse clicks and double-clicks on inner child controls reach the
' control that owns them, and measure controls get a command picture box. Mouse handlers attached
' to nested children climb the Parent chain with casts until they reach the owning control. They
' then look up its CtrlWinClass in AppState.CtrlWinItems by CtrlWinKey, and either select it, open
' the display-mode menu at an offset position, or call EditControl. Before acting, the mouse
' handlers check the window's fully-loaded flag or IsEditorReady. GetCommandPictureBox creates the
' command picture box at CommandIndex and sizes it on a later call; CmpPzGetCommand shows or
' removes it, and CmpPzSetCommand picks its image and stores the state that gates the hover image
' swaps.
Imports DevComponents.Instrumentation
Imports TalvaLor, DorroLio
Imports CalneZa
Imports MelriZa
Imports AppContext
Imports ControlTypes
Imports ControlValidation


Namespace DeviceWindows

Partial Friend Class CalibrationLayout

    ''' <summary>
    ''' Moves a pointer only when exactly one control of this window is selected and that control
    ''' has tipo 6. After a move, the secondary pointer is always copied from the main pointer so
    ''' the two stay together.
    ''' </summary>
    Public Sub CmpChangeStep(ByVal KEYCODE As Integer)
        '===============================================================================================
        'Questa funzione sposta il puntatore del potenziometro selezionato di uno STEP
        '(in gradi o della corsa), entro i limiti della scala del gauge
        '===============================================================================================

        If Not AppState.EditorForms(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        Dim g As GaugeControl = New GaugeControl()
        Dim Multi As Boolean
        Dim CTRL_COUNTER As Integer = 0
        Dim k As CtrlWinClass = New CtrlWinClass()
        Dim adder_gradi As Double
        Dim adder_corse As Double
        ' Only items whose windowindex matches this window count, so selections in other editor
        ' windows do not block stepping here.
        For Each c As CtrlWinClass In AppState.CtrlWinItems
            'Se appartiene al form ed è selezionato: al primo trovato, se è un potenziometro,
            'marca che è unico e lo salva in una variabile temporanea; al secondo marca che
            'non è unico ed esce
            If c.windowindex = Me.WindowIndex Then
                If c.Selected Then
                    CTRL_COUNTER = CTRL_COUNTER + 1
                    ' A second selected control clears Multi even if the first was a
                    ' potentiometer. If the first selected control is not tipo 6, Multi is never
                    ' set, so the method also exits with a single non-potentiometer selection.
                    If CTRL_COUNTER > 1 Then
                        Multi = False
                        Exit For
                    End If
                    If c.tipo = 6 Then
                        Multi = True
                        k = c
                    End If
                End If
            End If
        Next
        'Se la selezione NON è singola, esci subito
        If Not Multi Then
            Exit Sub
        End If
        'Resetto il flag
        Multi = False
        ' The key is looked up in ControlsByKey and cast to the potentiometer type. A missing key
        ' or a control of another type lands in the Catch, which logs the message and leaves the
        ' pointers untouched.
        Try
            g = CType(ControlsByKey.Item(k.MyKeyInCollection), Controllo_tipo_potenziometro).MyCursor
        Catch ex As Exception
            CommonModuleAC.SuperDebugPrint(ex.Message)
            Exit Sub
        End Try
        ' The two step sizes used below come from GetStepAdders, called with this window and the
        ' selected item. adder_gradi serves the plus/minus keys and adder_corse serves Page
        ' Up/Page Down.
        Call BitMaskHelper.GetStepAdders(WindowIndex, k, adder_gradi, adder_corse)
        ' Any KEYCODE other than these four keys matches no case and leaves the gauge unchanged.
        Select Case KEYCODE
            ' Both sides of the test go through RoundToLong. Example with whole numbers: pointer
            ' 95, step 10, max 100 gives 105 > 100, so the pointer stays at 95 instead of moving
            ' part of the way.
            Case vbKeyAdd ' STEP gradi in più
                If Not RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value + adder_gradi) > RoundToLong(g.LinearScales.Item(0).MaxValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value + adder_gradi
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                End If
            ' Like the plus case, a step that would pass the scale minimum is ignored rather than
            ' clamped.
            Case vbKeySubtract ' STEP gradi in meno
                If Not RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value - adder_gradi) < RoundToLong(g.LinearScales.Item(0).MinValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value - adder_gradi
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                End If
            ' Unlike the plus key, a stroke step that would pass the maximum snaps the pointer to
            ' the rounded maximum. Example: pointer 95, adder_corse 10, max 100 gives 105, so the
            ' pointer is set to 100.
            Case vbKeyPageUp ' STEP della CORSA in più, altrimenti al massimo
                If Not RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value + adder_corse) > RoundToLong(g.LinearScales.Item(0).MaxValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value + adder_corse
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                ElseIf RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value + adder_corse) > RoundToLong(g.LinearScales.Item(0).MaxValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = CDbl(RoundToLong(g.LinearScales.Item(0).MaxValue))
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                End If
            ' The downward mirror of Page Up: it steps down when the result stays at or above the
            ' rounded minimum, and otherwise sets the pointer to the rounded minimum.
            Case vbKeyPageDown ' STEP della CORSA in meno, altrimenti al minimo
                If Not RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value - adder_corse) < RoundToLong(g.LinearScales.Item(0).MinValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value - adder_corse
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                ElseIf RoundToLong(g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value - adder_corse) < RoundToLong(g.LinearScales.Item(0).MinValue) Then
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value = CDbl(RoundToLong(g.LinearScales.Item(0).MinValue))
                    g.LinearScales.Item(0).Pointers.Item(DataBinder.SecondaryPointer).Value = g.LinearScales.Item(0).Pointers.Item(DataBinder.MainPointer).Value
                End If
        End Select
    End Sub

    'Single click driver
    Public Sub SimpleClickEventDriver(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not AppState.EditorForms(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        'Se EditFreedomFlag è attivo esco.
        If AppState.EditorForms(WindowIndex).EditFreedomFlag Then Exit Sub
        ' The cast chain assumes the nesting GaugeControl → TableLayoutPanel → TableLayoutPanel →
        ' Controllo_tipo_potenziometro. Any other nesting throws InvalidCastException here.
        Dim G As GaugeControl = CType(sender, GaugeControl)
        Dim tlp As TableLayoutPanel = CType(G.Parent, TableLayoutPanel)
        Dim pnl As TableLayoutPanel = CType(tlp.Parent, TableLayoutPanel)
        Dim ctrl As Controllo_tipo_potenziometro = CType(pnl.Parent, Controllo_tipo_potenziometro)
        Dim ITEM As CtrlWinClass = CType(AppState.CtrlWinItems.Item(ctrl.CtrlWinKey), CtrlWinClass)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' The mouse position, which is relative to the gauge, is shifted by the potentiometer
            ' control's Left/Top before it is passed to OnDisplayModeChanged. Every button other
            ' than Right selects the item.
            OnDisplayModeChanged(sender, ctrl.Left + e.X, ctrl.Top + e.Y)
        Else
            OnControlClicked(ITEM)
        End If
    End Sub

    ''' <summary>
    ''' A MemoryDumpPanel's parent goes into ClickCtrlCtrl, which climbs two TableLayoutPanel levels
    ''' through ClickTLyP to reach ClickCtrl. So the owning potentiometer sits three parents above
    ''' the panel.
    ''' </summary>
    Public Sub HandleMouseClickOverException(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' This sender is MemoryDumpPanel
        ClickCtrlCtrl(CType(sender, MemoryDumpPanel).Parent, e)
    End Sub

    Public Sub HandleMouseRightClickOverException(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' This sender is MemoryDumpPanel
        ClickCtrlCtrl(CType(sender, MemoryDumpPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' The sender must be a TableLayoutPanel; its parent is passed on one level up.
    ''' </summary>
    Public Sub ClickCtrlCtrl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ClickTLyP(CType(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Entry point for a DataGridView child: it joins the chain at ClickTLyP, so the grid's parent
    ''' must be the TableLayoutPanel directly under the potentiometer's layout panel.
    ''' </summary>
    Public Sub ClickGridDataGridView(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ClickTLyP(CType(sender, DataGridView).Parent, e)
    End Sub

    Public Sub ClickTLyP(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ClickCtrl(CType(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Shared right/left click logic for potentiometer controls. ClickPictureBox and GaugeClick
    ''' repeat it for LED and gauge controls.
    ''' </summary>
    Public Sub ClickCtrl(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not IsEditorReady() Then Exit Sub
        Dim Item As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_potenziometro).CtrlWinKey), CtrlWinClass)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ' When nothing is selected, a right-click first selects the clicked item, so the menu
            ' that follows has a target. An existing selection is kept as it is.
            Dim ClkSCount As Integer = CountSelectedControls()
            If ClkSCount = 0 Then OnControlClicked(Item) 'se ho selezionato qualcosa di salvato, non devo ripristinare la selezione
            Dim Insel As Boolean
            Dim itemCollectionTag As Control = New Control()
            ' TryGetControl gets the item's key together with Insel and the placeholder control.
            ' Only when Insel comes back True is the returned control's Left/Top used to place the
            ' menu; otherwise a right-click opens no menu.
            Call TryGetControl(Item.MyKeyInCollection, Insel, itemCollectionTag)
            If Insel Then
                Dim t_LEFT As Integer = itemCollectionTag.Left
                Dim t_TOP As Integer = itemCollectionTag.Top
                OnDisplayModeChanged(sender, t_LEFT + e.X, t_TOP + e.Y)
            End If
        Else
            OnControlClicked(Item)
        End If
    End Sub


    ''' <summary>
    ''' A PictureBox sits directly inside a Controllo_tipo_led, so a single Parent step reaches the
    ''' LED control.
    ''' </summary>
    Public Sub HandleClickOverException(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' This sender is PictureBox
        ClickPictureBox(CType(sender, PictureBox).Parent, e)
    End Sub

    ''' <summary>
    ''' Same flow as ClickCtrl, but the sender must be a Controllo_tipo_led.
    ''' </summary>
    Public Sub ClickPictureBox(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not IsEditorReady() Then Exit Sub
        Dim Item As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_led).CtrlWinKey), CtrlWinClass)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ClkSCount As Integer = CountSelectedControls()
            If ClkSCount = 0 Then OnControlClicked(Item) 'se ho selezionato qualcosa di salvato, non devo ripristinare la selezione
            Dim Insel As Boolean
            Dim itemCollectionTag As Control = New Control()
            Call TryGetControl(Item.MyKeyInCollection, Insel, itemCollectionTag)
            If Insel Then
                Dim t_LEFT As Integer = itemCollectionTag.Left
                Dim t_TOP As Integer = itemCollectionTag.Top
                OnDisplayModeChanged(sender, t_LEFT + e.X, t_TOP + e.Y)
            End If
        Else
            OnControlClicked(Item)
        End If
    End Sub

    ''' <summary>
    ''' A GaugeControl placed directly in a Controllo_tipo_Gauge needs one Parent step. A gauge
    ''' inside a potentiometer goes through SimpleClickEventDriver instead.
    ''' </summary>
    Public Sub HandleMouseClickOverException2(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' This sender is GaugeControl
        GaugeClick(CType(sender, GaugeControl).Parent, e)
    End Sub

    ''' <summary>
    ''' Same flow as ClickCtrl, but the sender must be a Controllo_tipo_Gauge.
    ''' </summary>
    Public Sub GaugeClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Not IsEditorReady() Then Exit Sub
        Dim Item As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_Gauge).CtrlWinKey), CtrlWinClass)
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim ClkSCount As Integer = CountSelectedControls()
            If ClkSCount = 0 Then OnControlClicked(Item) 'se ho selezionato qualcosa di salvato, non devo ripristinare la selezione
            Dim Insel As Boolean
            Dim itemCollectionTag As Control = New Control()
            Call TryGetControl(Item.MyKeyInCollection, Insel, itemCollectionTag)
            If Insel Then
                Dim t_LEFT As Integer = itemCollectionTag.Left
                Dim t_TOP As Integer = itemCollectionTag.Top
                OnDisplayModeChanged(sender, t_LEFT + e.X, t_TOP + e.Y)
            End If
        Else
            OnControlClicked(Item)
        End If
    End Sub

    ''' <summary>
    ''' Double-click on a potentiometer's gauge: the gauge's parent enters the same two-level
    ''' TableLayoutPanel climb used for single clicks, ending in DbClickCtrl.
    ''' </summary>
    Public Sub HandleDoubleClickOverException(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This sender is GaugeControl
        DbClickCtrlCtrl(CType(sender, GaugeControl).Parent, e)
    End Sub

    Public Sub HandleDumpPanelDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This sender is MemoryDumpPanel
        DbClickCtrlCtrl(CType(sender, MemoryDumpPanel).Parent, e)
    End Sub

    Public Sub HandleDumpPanelDoubleClick2(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This sender is MemoryDumpPanel
        DbClickCtrlCtrl(CType(sender, MemoryDumpPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Double-click counterpart of ClickCtrlCtrl; the sender must be a TableLayoutPanel.
    ''' </summary>
    Public Sub DbClickCtrlCtrl(ByVal sender As Object, ByVal e As System.EventArgs)
        DbClickTLyP(CType(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' A DataGridView's double-click joins the chain one level later, at DbClickTLyP.
    ''' </summary>
    Public Sub DbClickGridDataGridView(ByVal sender As Object, ByVal e As System.EventArgs)
        DbClickTLyP(CType(sender, DataGridView).Parent, e)
    End Sub

    Public Sub DbClickTLyP(ByVal sender As Object, ByVal e As System.EventArgs)
        DbClickCtrl(CType(sender, TableLayoutPanel).Parent, e)
    End Sub

    ''' <summary>
    ''' Every double-click path ends here or in GaugeDbClick/LedDbClick. Each resolves the owning
    ''' control's CtrlWinClass and opens it with EditControl, with no check of the mouse button or
    ''' the selection.
    ''' </summary>
    Public Sub DbClickCtrl(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not AppState.EditorForms(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        Dim svn As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_potenziometro).CtrlWinKey), CtrlWinClass)
        Call EditControl(svn)
    End Sub

    ''' <summary>
    ''' For a GaugeControl inside a Controllo_tipo_Gauge, one Parent step reaches the owner.
    ''' </summary>
    Public Sub HandleDoubleClickOverException2(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This sender is GaugeControl
        GaugeDbClick(CType(sender, GaugeControl).Parent, e)
    End Sub

    Public Sub GaugeDbClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not AppState.EditorForms(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        Dim svn As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_Gauge).CtrlWinKey), CtrlWinClass)
        Call EditControl(svn)
    End Sub

    ''' <summary>
    ''' For the PictureBox of an LED control, one Parent step reaches the Controllo_tipo_led.
    ''' </summary>
    Public Sub HandleDoubleClickOverException3(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This sender is PictureBox
        LedDbClick(CType(sender, PictureBox).Parent, e)
    End Sub

    Public Sub LedDbClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not AppState.EditorForms(WindowIndex).FLAG_FRMWINEDITOR_CARICATA_COMPLETAMENTE Then Exit Sub
        Dim svn As CtrlWinClass = CType(AppState.CtrlWinItems(CType(sender, Controllo_tipo_led).CtrlWinKey), CtrlWinClass)
        Call EditControl(svn)
    End Sub


    ''' <summary>
    ''' The command picture box always lives at Controls index CommandIndex. When Count equals
    ''' CommandIndex the slot is empty, so Add puts the new box exactly at that index. The first
    ''' call creates the box without sizing it; a later call with CommandSizeIsDefined False sets
    ''' its size.
    ''' </summary>
    Public Function GetCommandPictureBox(ByVal MeasureCtrl As Controllo_tipo_misura, ByVal ITEM As CtrlWinClass) As PictureBox
        'This function builds the command picturebox of the MEASURE control, or resizes the existing one.
        '===============================================================================================
        'Se la prima condizione si verifica, creo la picture box che conterrà l'immagine collegata al comando
        'del controllo, e le configuro i valori di default che poi verranno modificati
        '(dopo la chiamata della funzione stessa).
        '===============================================================================================
        If MeasureCtrl.Controls.Count = MeasureCtrl.CommandIndex Then
            'Questa istruzione aggiunge una picturebox ai controls del controllo di tipo misura
            MeasureCtrl.Controls.Add(New Windows.Forms.PictureBox())
            'Istanzio un oggetto temporaneo per velocizzare la scrittura del codice
            Dim t As System.Windows.Forms.PictureBox = CType(MeasureCtrl.Controls.Item(MeasureCtrl.CommandIndex), System.Windows.Forms.PictureBox)
            'Assegno i pre-requisiti al picturebox che poi modificherò dopo la chiamata
            t.Anchor = System.Windows.Forms.AnchorStyles.None
            ' Handlers are attached only when the box is created, so calling this function again
            ' does not stack duplicate MouseDown/Hover/Leave handlers.
            t.Cursor = System.Windows.Forms.Cursors.Default
            t.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            t.TabStop = False
            t.Visible = True
            AddHandler t.MouseDown, AddressOf OnPictureMouseDown
            AddHandler t.MouseHover, AddressOf OnCommandPictureHover
            AddHandler t.MouseLeave, AddressOf OnCommandPictureLeave
        Else ' Se il controllo è già stato creato 
            ' Sizing runs once per creation: CmpPzGetCommand clears CommandSizeIsDefined when it
            ' removes the box, so a recreated box is sized again.
            If Not ITEM.CommandSizeIsDefined Then
                Dim t As System.Windows.Forms.PictureBox = CType(MeasureCtrl.Controls.Item(MeasureCtrl.CommandIndex), System.Windows.Forms.PictureBox)
                '--------------------------------------------------------------------------------
                t.Height = ITEM.CommandSize
                '--------------------------------------------------------------------------------
                'I due comandi di default hanno bisogno di un differente ridimensionamento
                Select Case ITEM.CommandImage_Type
                    Case 0
                        ' The width keeps the default image's aspect ratio. Example: CommandSize
                        ' 30 with a 60×40 image gives a width of 30 × 1.5 = 45. For a
                        ' CommandImage_Type other than 0 or 1 only the height changes, but the
                        ' size is still marked as defined.
                        t.Width = CInt(t.Height * (My.Resources.pressedQ.Width / My.Resources.pressedQ.Height))
                    Case 1
                        t.Width = CInt(t.Height * (My.Resources.qon.Width / My.Resources.qon.Height))
                End Select
                '--------------------------------------------------------------------------------
                ITEM.CommandSizeIsDefined = True
            End If
        End If
        ' Returns the box at CommandIndex in both branches, whether it was just created or already
        ' present.
        GetCommandPictureBox = CType(MeasureCtrl.Controls.Item(MeasureCtrl.CommandIndex), System.Windows.Forms.PictureBox)
    End Function

    ''' <summary>
    ''' The image is swapped only while comando_image_index is 0, the state CmpPzSetCommand stores
    ''' for Action_Index 0. The hovered flag stops repeated MouseHover events from reassigning the
    ''' image.
    ''' </summary>
    Private Sub OnCommandPictureHover(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).comando_image_index = 0 And (Not CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comando_Image_hovered) Then
            Select Case CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comandi_image_type
                ' Type 0 has a hover image. Type 1 sets no image, but the hovered flag is still
                ' set so that Leave stays symmetric.
                Case 0
                    CType(sender, PictureBox).Image = My.Resources.hoveredQ
                Case 1
            End Select
            CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comando_Image_hovered = True
        End If
    End Sub

    ''' <summary>
    ''' Undoes the hover: for type 0 it restores the normal image and clears the flag, but only if
    ''' the hover actually swapped it.
    ''' </summary>
    Private Sub OnCommandPictureLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        If CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).comando_image_index = 0 And CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comando_Image_hovered Then
            Select Case CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comandi_image_type
                Case 0
                    CType(sender, PictureBox).Image = My.Resources.normalQ
                Case 1
            End Select
            CType(CType(sender, PictureBox).Parent, Controllo_tipo_misura).Comando_Image_hovered = False
        End If
    End Sub

    ''' <summary>
    ''' GetMeasure looks up the measure control by the item's key; flg receives its outcome but is
    ''' not consulted here.
    ''' </summary>
    Public Sub CmpPzGetCommand(ByVal CommandPzObject As CtrlWinClass)
        'Questa funzione rende visibile la picture box del comando del controllo, se il comando è abilitato,
        'altrimenti la rimuove.
        Dim flg As Boolean
        'Ottengo il controllo di tipo misura
        Dim mctrl As Controllo_tipo_misura = GetMeasure(CommandPzObject.MyKeyInCollection, flg)
        ' When the command is enabled, the box is created or resized through GetCommandPictureBox
        ' and made visible.
        If CommandPzObject.CommandEnabled Then
            'Recuperando la picture box solo se abilitata
            Dim pbx As PictureBox = GetCommandPictureBox(mctrl, CommandPzObject)
            pbx.Visible = True
        Else
            ' The box is removed only when it is the last child, at CommandIndex. Example:
            ' CommandIndex 3 and Count 4 removes index 3; Count 3 means there is no box and
            ' nothing happens.
            If mctrl.Controls.Count = mctrl.CommandIndex + 1 Then
                Dim oldPbx As Control = mctrl.Controls.Item(mctrl.CommandIndex)
                mctrl.Controls.RemoveAt(mctrl.CommandIndex)
                ' The removed box is disposed, and CommandSizeIsDefined is reset so a later enable
                ' sizes the new box.
                oldPbx.Dispose()
                CommandPzObject.CommandSizeIsDefined = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the command image from Action_Index: 1 selects the pressed/on image, 0 the normal/off
    ''' image, and any other value the disabled/unknown image. The choice between each pair depends
    ''' on CommandImage_Type 0 or 1. It does nothing when the command is disabled.
    ''' </summary>
    Public Sub CmpPzSetCommand(ByVal CommandPzObject As CtrlWinClass, ByVal Action_Index As BitOperation)
        Dim flg As Boolean
        If CommandPzObject.CommandEnabled Then
            Dim MyItem As Controllo_tipo_misura = GetMeasure(CommandPzObject.MyKeyInCollection, flg)
            Dim pbx As PictureBox = GetCommandPictureBox(MyItem, CommandPzObject)
            ' The image type is copied onto the measure control on every call, because the hover
            ' handlers read it from there rather than from the item.
            MyItem.Comandi_image_type = CommandPzObject.CommandImage_Type
            ' If the resource variable have a new value compared to the old one or
            ' Do not exist the pic element I set the resource value, passed by param, to the 
            ' element.
            If MyItem.comando_image_index <> Action_Index Or pbx.Image Is Nothing Then
                If Action_Index = 1 Then
                    Select Case MyItem.Comandi_image_type
                        Case 0
                            pbx.Image = My.Resources.pressedQ
                        Case 1
                            pbx.Image = My.Resources.qon
                    End Select
                Else
                    If Action_Index = 0 Then
                        Select Case MyItem.Comandi_image_type
                            Case 0
                                pbx.Image = My.Resources.normalQ
                            Case 1
                                pbx.Image = My.Resources.qoff
                        End Select
                    Else
                        Select Case MyItem.Comandi_image_type
                            Case 0
                                pbx.Image = My.Resources.disabledQ
                            Case 1
                                pbx.Image = My.Resources.qunknown
                        End Select
                    End If
                End If
                ' The stored index controls hover: only index 0 lets OnCommandPictureHover swap in
                ' the hover image.
                MyItem.comando_image_index = Action_Index
            End If
        End If
    End Sub

End Class

End Namespace
