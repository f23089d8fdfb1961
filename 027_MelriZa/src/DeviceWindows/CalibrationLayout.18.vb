' Handles the editing actions of a calibration layout window: undo and redo snapshots for each
' control, a floating selection rectangle, and moving, copying and aligning the selected controls
' of window WindowIndex. Every edit that changes a position calls AddInUndo before changing a
' control and RecordRedo after arranging it, so both histories hold a clone stored under the same
' operation number of ActiveDialogWindow(WindowIndex). ShowSelectionBox or ShowMoveSelectionBox
' must run before MoveSelectedControls or CopySelectedControls, because they store each selected
' control's offset from the rectangle corner in dx_vertice_selezione and dy_vertice_selezione. The
' EnterPlacementMode methods put the shared WindowManager into a pick-a-target state, and the
' StartAlign methods leave it and align to the chosen control.
Imports CalneZa.CommonModuleAC
Imports TalvaLor, DorroLio
Imports MelriZa
Namespace DeviceWindows
Partial Friend Class CalibrationLayout

    ''''''''''''''''Procedure di gestione FILE UNDO E REDO
    Public Sub AddInUndo(ByVal b As CtrlWinClass)
        'aumento di 1 il numero di modifiche dell'oggetto
        AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationCounter = AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex + 1
        ' Counter and index both end at the old index plus one, which becomes the number of the
        ' operation being recorded; the redo entry for the same edit reuses this number.
        AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex = AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationCounter

        ' The snapshot is taken from b as it is now, so callers invoke this before changing the
        ' control's position.
        Dim aux As UndoRedoClass = New UndoRedoClass
        aux.CtrlWinCfg = b.Clone()
        ' Discards entries at positions from the new index up to the end before appending.
        ' Example: with 5 entries and index 2, the new index is 3, positions 5, 4 and 3 are
        ' removed, and the snapshot is appended under key "3" (Trim drops the leading space that
        ' Str puts before positive numbers).
        For i As Integer = _undoHistory.Count To AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex Step -1
            _undoHistory.Remove(i)
        Next
        'mi accodo in coda l'elemento appena inserito
        _undoHistory.Add(aux, Trim(Str(AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex)))
    End Sub
    ''' <summary>
    ''' Steps back one operation by dropping the newest undo snapshot and lowering counter and index
    ''' together by one; it assumes at least one entry has been recorded.
    ''' </summary>
    Public Sub Undo()

        ' Removes by position Count, which is the last entry appended by AddInUndo.
        _undoHistory.Remove(_undoHistory.Count)
        AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationCounter = AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex - 1
        AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex = AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationCounter

    End Sub
    ''' <summary>
    ''' Records the state after an edit; unlike AddInUndo it does not advance the operation number,
    ''' so it pairs with the AddInUndo call made just before the change.
    ''' </summary>
    Public Sub RecordRedo(ByVal b As CtrlWinClass)
        Dim aux As UndoRedoClass = New UndoRedoClass
        aux.CtrlWinCfg = b.Clone()
        ' Same truncation as in AddInUndo, applied to the redo list with the current index, so any
        ' redo entries from the new operation onward are dropped.
        For i As Integer = _redoHistory.Count To AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex Step -1
            _redoHistory.Remove(i)
        Next
        ' A failed insert, for example a key that is already in use, is only written to the debug
        ' output and the method returns normally.
        Try
            'mi accodo in coda l'elemento appena inserito
            _redoHistory.Add(aux, Trim(Str(AppContext.AppState.ActiveDialogWindow(WindowIndex).OperationIndex)))
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Starts a target-picking state (status 3) that only makes sense when something is selected:
    ''' button insertion is enabled, the move handle is hidden, and the status bar asks for a
    ''' destination control. Modes 4 and 5 below differ only in the status value.
    ''' </summary>
    Public Sub EnterPlacementMode3()
        If HasSelectedControl() = False Then Return
        Common.WindowManager.DisplayStatus = 3
        Common.WindowManager.AbilitaInserimentoBottoni = True
        SetMoveHandleVisible(False)
        Call AppContext2.AppContext.SendOnStatusBar(Resources2.StringKeys.TranslateMessage("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub
    Public Sub EnterPlacementMode4()
        If HasSelectedControl() = False Then Return
        Common.WindowManager.DisplayStatus = 4
        Common.WindowManager.AbilitaInserimentoBottoni = True
        SetMoveHandleVisible(False)
        Call AppContext2.AppContext.SendOnStatusBar(Resources2.StringKeys.TranslateMessage("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub
    Public Sub EnterPlacementMode5()
        If HasSelectedControl() = False Then Return
        Common.WindowManager.DisplayStatus = 5
        Common.WindowManager.AbilitaInserimentoBottoni = True
        SetMoveHandleVisible(False)
        Call AppContext2.AppContext.SendOnStatusBar(Resources2.StringKeys.TranslateMessage("StatusBar_frmWinEditor", "DESTCONTROL"))
    End Sub
    ''' <summary>
    ''' Ends a placement mode by resetting status to 0, disabling insertion and showing the move
    ''' handle again, then aligns the selection to the chosen control b; this one gives the
    ''' selection b's posx.
    ''' </summary>
    Public Sub StartAlignHorizontal(ByVal b As CtrlWinClass)
        Common.WindowManager.DisplayStatus = 0
        Common.WindowManager.AbilitaInserimentoBottoni = False
        SetMoveHandleVisible(True)
        Call AppContext2.AppContext.DisOn()
        Call AlignColumnToControl(b)
    End Sub

    ''' <summary>
    ''' Same exit from placement mode, then gives the selection b's posy.
    ''' </summary>
    Public Sub StartAlignVertical(ByVal b As CtrlWinClass)
        Common.WindowManager.DisplayStatus = 0
        Common.WindowManager.AbilitaInserimentoBottoni = False
        SetMoveHandleVisible(True)
        Call AppContext2.AppContext.DisOn()
        Call AlignRowToControl(b)
    End Sub
    ''' <summary>
    ''' Same exit from placement mode, then hands b to ApplyLayoutToSelected.
    ''' </summary>
    Public Sub StartAlignBoth(ByVal b As CtrlWinClass)
        Common.WindowManager.DisplayStatus = 0
        Common.WindowManager.AbilitaInserimentoBottoni = False
        SetMoveHandleVisible(True)
        Call AppContext2.AppContext.DisOn()
        Call ApplyLayoutToSelected(b)
    End Sub
    Public Sub ShowSelectionBox()
        ' Exits without drawing the rectangle during calibration communication, in read-only mode,
        ' while a rectangle is already active (set below) or while button insertion is enabled.
        If AppContext.AppState.ActiveDialogWindow(WindowIndex).Sottomodalita_comunicazione = DisplayFormStateClass.DISPLAYFORMMODE.MODALITA_COMUNICAZIONE_CALIBRAZIONE Then Exit Sub
        If _isReadOnly = True Then Exit Sub
        If Common.WindowManager.SuperDefineObjectActive = True Then Exit Sub
        If Common.WindowManager.AbilitaInserimentoBottoni = True Then Exit Sub
        Call HideActionButton()
        If HasSelectedControl() = False Then Exit Sub
        'nascondo i pulsanti selezionati
        Dim fbut As System.Windows.Forms.Control
        ' The real form controls of the selected items in this window are hidden, so only the
        ' floating rectangle shows where they are while the user picks a destination.
        For Each win As TalvaLor.CtrlWinClass In AppContext.AppState.WindowCollection
            If win.windowindex = WindowIndex Then
                If win.Selected = True Then
                    fbut = New System.Windows.Forms.Control
                    Dim esiste As Boolean
                    Call TryGetControl(win.MyKeyInCollection, esiste, fbut)
                    If esiste Then fbut.Visible = False
                End If
            End If
        Next

        'distruggo la selezione corrente
        PendingUpdates.Clear()
        HideHighlight()
        Dim mypunto As Integer
        Dim mywindow As Integer
        Dim w, H As Integer

        'accendo il rettangolo flottante temporaneo
        Call GetSelectionBounds(mypunto, mywindow, w, H)

        ' Offsets are stored for selected controls in every window, relative to the rectangle
        ' corner scaled by the current factors. Example: posx 300, left 100, X factor 2 gives an
        ' offset of 100; a later move to x 150 puts posx at 100 + 300 = 400.
        For Each win As TalvaLor.CtrlWinClass In AppContext.AppState.WindowCollection
            'se il controllo corrente appartiene alla selezione lo memorizzo con l'offset di spostamento
            If win.Selected = True Then
                win.dx_vertice_selezione = win.posx - mypunto * AppContext2.AppContext.pntSizeCorrenteX
                win.dy_vertice_selezione = win.posy - mywindow * AppContext2.AppContext.DpiScale
            End If
        Next win

        ' rettangolo flottante temporaneo defnito con la selezione attiva
        _selectionBox.Left = mypunto
        _selectionBox.Top = mywindow
        _selectionBox.Width = w
        _selectionBox.Height = H
        ' Keeps the rectangle's original left, top, right and bottom edges in the shared
        ' WindowManager, together with the source window, for the code that handles the drop.
        Common.WindowManager.ModoSuperInsOld.posX = mypunto
        Common.WindowManager.ModoSuperInsOld.posY = mywindow
        Common.WindowManager.ModoSuperInsOld.posXright = mypunto + w
        Common.WindowManager.ModoSuperInsOld.posYdown = mywindow + H
        Common.WindowManager.SuperDefinitionFromWindowIndex = WindowIndex
        _selectionBox.SendToBack()
        _selectionBox.Show()
        ' Status 1 marks a selection whose originals were hidden; ShowMoveSelectionBox uses 2 and
        ' leaves them visible.
        Common.WindowManager.DisplayStatus = 1
        Common.WindowManager.SuperDefineObjectActive = True
        Call AppContext2.AppContext.SendOnStatusBar(Resources2.StringKeys.TranslateMessage("StatusBar_frmWinEditor", "DESTPOINT"))
        'se non è abilitata la modifica disabilito gli elementi
        If AppContext.AppState.ActiveDialogWindow(WindowIndex).Modifica_Abilitata = False Then ToggleEditMode()
    End Sub

    ''' <summary>
    ''' Places each selected, device-compatible control of this window at the rectangle corner (x,
    ''' y) plus its stored offset. When done is True, positions are left as they are and no undo or
    ''' redo is recorded; controls are only shown again and arranged, and the selection is then
    ''' cleared.
    ''' </summary>
    Public Sub MoveSelectedControls(ByVal x As Integer, ByVal y As Integer, Optional ByVal done As Boolean = False)
        ' riposiziono la selezione corrente

        Dim fbut As System.Windows.Forms.Control
        Dim esiste As Boolean
        For Each win As TalvaLor.CtrlWinClass In AppContext.AppState.WindowCollection
            If win.windowindex = WindowIndex Then
                If win.Selected Then
                    'modifico solo i controlli che incontrano le ipotesi correttive
                    If HasCompatibleDevice(win) = True Then
                        ' Each control gets its own AddInUndo call, so moving three controls adds
                        ' three operation numbers and needs three Undo calls to reverse.
                        If Not done Then AddInUndo(win)

                        If Not done Then
                            ' Uses the offsets from ShowSelectionBox or ShowMoveSelectionBox;
                            ' without them a control would be placed with a stale offset.
                            win.posx = win.dx_vertice_selezione + x * AppContext2.AppContext.pntSizeCorrenteX
                            win.posy = win.dy_vertice_selezione + y * AppContext2.AppContext.DpiScale
                        End If
                        fbut = New System.Windows.Forms.Control
                        Call TryGetControl(win.MyKeyInCollection, esiste, fbut)
                        If esiste Then
                            fbut.Visible = True
                            ' Arranges the control using the current DisplayStatus, and the redo
                            ' snapshot is taken after that, so it holds the arranged position.
                            ArrangeControl(False, win, Common.WindowManager.DisplayStatus, False, True, True)
                            If Not done Then
                                RecordRedo(win)
                            End If
                        End If
                    End If
                End If
            End If
        Next
        AppContext.AppState.ActiveDialogWindow(WindowIndex).StatoDatiModificati = True
        ' The selection is cleared only after the loop, because the loop relies on Selected to
        ' find the controls.
        If done Then
            ClearSelection()
            If GetDisplayMode() <> 0 Then
                FormManagement.FormManager.SelectedWindow = Nothing
                PendingUpdates.Clear()
            End If
        End If

        ' In display mode 0 the outside and stacked checks run again after the move; their return
        ' values are not used.
        If GetDisplayMode() <> 0 Then
            RebuildWindowControls(False, False)
        Else
            If SelectOutsideControls(True, False) Then
            End If
            If SelectStackedControls(True) Then
            End If
        End If
        RebuildSelection(3, False)
    End Sub

    ''' <summary>
    ''' Like ShowSelectionBox but without its guards and without hiding the original controls; it
    ''' computes the same offsets and rectangle and sets status 2.
    ''' </summary>
    Public Sub ShowMoveSelectionBox()
        If HasSelectedControl() = False Then Exit Sub
        PendingUpdates.Clear()
        Dim mypunto As Integer
        Dim mywindow As Integer
        Dim w, H As Integer

        Call GetSelectionBounds(mypunto, mywindow, w, H)

        For Each win As TalvaLor.CtrlWinClass In AppContext.AppState.WindowCollection
            'se il controllo corrente appartiene alla selezione lo memorizzo con l'offset di spostamento
            If win.Selected = True Then
                win.dx_vertice_selezione = win.posx - mypunto * AppContext2.AppContext.pntSizeCorrenteX
                win.dy_vertice_selezione = win.posy - mywindow * AppContext2.AppContext.DpiScale
            End If
        Next win

        _selectionBox.Left = mypunto
        _selectionBox.Top = mywindow
        _selectionBox.Width = w
        _selectionBox.Height = H
        Common.WindowManager.ModoSuperInsOld.posX = mypunto
        Common.WindowManager.ModoSuperInsOld.posY = mywindow
        Common.WindowManager.ModoSuperInsOld.posXright = mypunto + w
        Common.WindowManager.ModoSuperInsOld.posYdown = mywindow + H
        Common.WindowManager.SuperDefinitionFromWindowIndex = WindowIndex
        _selectionBox.SendToBack()
        _selectionBox.Show()
        Common.WindowManager.DisplayStatus = 2
        Common.WindowManager.SuperDefineObjectActive = True
        Call AppContext2.AppContext.SendOnStatusBar(Resources2.StringKeys.TranslateMessage("StatusBar_frmWinEditor", "DESTPOINT"))
    End Sub

    ''' <summary>
    ''' Pastes a clone of every selected, device-compatible control from any window into this window
    ''' at corner (x, y) plus the stored offset. It appends each new key to MyListofNewObjectPasted
    ''' (first one at index 0, array untouched if nothing is pasted) and returns True if at least
    ''' one control was pasted.
    ''' </summary>
    Public Function CopySelectedControls(ByVal x As Integer, ByVal y As Integer, ByRef MyListofNewObjectPasted() As String) As Boolean
        Dim i As Integer = -1
        ' The count is read once, so clones appended to WindowCollection inside the loop are not
        ' visited and copied again.
        Dim azla As Integer = AppContext.AppState.WindowCollection.Count
        Dim PasteDone As Boolean = False
        ' riposiziono la selezione corrente
        Dim aux As CtrlWinClass
        ' Unlike Move, there is no window filter here; the source window stays reachable through
        ' aux.windowindex, which is used below for the pointer value.
        For windrif As Integer = 1 To azla
            aux = AppContext.AppState.WindowCollection.Item(windrif)
            If aux.Selected = True Then
                'modifico solo i controlli che incontrano le ipotesi correttive
                If HasCompatibleDevice(aux) = True Then
                    ' in posizione indicata dal mouse

                    'duplico il controllo selezionato
                    Dim WorkControl As CtrlWinClass
                    WorkControl = aux.Clone()

                    WorkControl.windowindex = WindowIndex
                    WorkControl.Selected = False


                    WorkControl.posx = WorkControl.dx_vertice_selezione + x * AppContext2.AppContext.pntSizeCorrenteX
                    WorkControl.posy = WorkControl.dy_vertice_selezione + y * AppContext2.AppContext.DpiScale
                    ' The clone gets a fresh ID for this window, and the ID also sets its write
                    ' order and its collection key, so it never shares a key with its source.
                    WorkControl.ID = Common.WindowManager.SetNextControl(WindowIndex)
                    WorkControl.OrdineScritturaPerLogStoreEChart = WorkControl.ID

                    'aggiungo il controllo nella collezione WindowColletion
                    WorkControl.MyKeyInCollection = Common.WindowManager.ASSEMBLE_MY_KEY_WINDOW(WindowIndex, WorkControl.ID)
                    i = i + 1
                    ReDim Preserve MyListofNewObjectPasted(i)
                    MyListofNewObjectPasted(i) = WorkControl.MyKeyInCollection
                    ' Because AddInUndo clones the control right away, the undo snapshot keeps
                    ' CtrlAggiornabile False while the live clone goes on with True.
                    WorkControl.CtrlAggiornabile = False
                    Call AddInUndo(WorkControl)
                    WorkControl.CtrlAggiornabile = True

                    AppContext.AppState.WindowCollection.Add(WorkControl, WorkControl.MyKeyInCollection, , )
                    Call BuildControl(WorkControl.MyKeyInCollection)
                    Dim esecutivo As Boolean = False
                    ' Type-specific setup runs after BuildControl so it acts on a control that is
                    ' already registered; for type 6, aggiornaStatusPulsante may set esecutivo
                    ' through its ByRef argument.
                    If WorkControl.CtrlAggiornabile Then
                        Select Case WorkControl.tipo
                            Case 6
                                'scrivo dello stato del bottone corrente e dei suoi collegati
                                Call ControlTypes.DataBinder.aggiornaStatusPulsante(False, WorkControl, 1100, False, esecutivo)
                                Call ControlValidation.BitMaskHelper.GeneraCacheItem(WorkControl.windowindex, WorkControl)
                                If ControlValidation.BitMaskHelper.UpdateToTableON = True Then
                                    ' For slider id 7 the new control takes the current pointer
                                    ' value read from the source control through its own window's
                                    ' layout.
                                    If WorkControl.SliderID = 7 Then
                                        Call SetPointerValue(WorkControl, AppContext.AppState.CalibrationLayouts(CInt(aux.windowindex)).GetPointerValue(aux))
                                    End If

                                End If
                            Case 5
                                'scrivo dello stato dell'oggetto corrente
                                AddressResolver.AddressResolver.ChangeCurrentOBJSTATE(WorkControl.windowindex, WorkControl)
                            Case 2
                                If WorkControl.CommandEnabled = True Then WorkControl.CommandSizeIsDefined = False
                        End Select
                    End If
                    ' Skipped when the type 6 update reported esecutivo, otherwise the new control
                    ' is arranged with status -1 before its redo snapshot is taken.
                    If esecutivo = False Then Call ArrangeControl(False, WorkControl, -1, False, True, True)
                    Call RecordRedo(WorkControl)
                    PasteDone = True
                End If
            End If
        Next windrif
        'se avviene uno spostamento devo aggiornare i controlli svincolati

        If PasteDone = True Then
            ' Refreshing of editors, boundaries, layers, caches and masks runs once for the whole
            ' paste rather than once per control.
            Call RefreshControlForALLEDITEORWINDOWS(WindowIndex)
            Call Common.WindowManager.ControlliRadiciOutOfBoundaryWinCorrente(WindowIndex)
            Call Common.WindowManager.AggiornaLayerOfLiveControl(WindowIndex)
            Call ClearEditorCache()

            If IsNothing(FormManagement.FormManager.SelectedWindow) = False Then RefreshWindowControls(FormManagement.FormManager.SelectedWindow.DbMisBasePuro_get(), False)
            ControlValidation.BitMaskHelper.RefreshMasks()
            Common.WindowManager.RefreshLayers()

            AppContext.AppState.ActiveDialogWindow(WindowIndex).StatoDatiModificati = True
            If GetDisplayMode() <> 0 Then
                RebuildWindowControls(False, False)
                RebuildSelection(3, False)
            Else
                If SelectOutsideControls(True, False) Then
                End If
                If SelectStackedControls(True) Then
                End If
            End If

        End If

        ' False means nothing was selected or no selected control passed HasCompatibleDevice.
        Return PasteDone
    End Function

    ''' <summary>
    ''' Returns False when b has a serial-style device (line not empty, not "ETHERNET", nonzero bit
    ''' rate) and some updatable, non-type-1 control of this window has a device whose line or bit
    ''' rate differs. Example: b at line L and 9600, another control at line L and 19200 gives
    ''' False.
    ''' </summary>
    Private Function HasCompatibleDevice(ByVal b As CtrlWinClass) As Boolean
        Dim Compatibile As Boolean = True
        Dim LineaApp As String = ""
        Dim BitRateApp As Integer = 0
        If b.DbMisBasePuro_get() <> "" Then
            LineaApp = AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get()).LineString_Application
            BitRateApp = AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(b.DbMisBasePuro_get()).BitRate_Application
        Else
            SuperDebugPrint("no db")
        End If
        ' Controls without a device entry, of type 1, on ETHERNET or with bit rate 0 skip the scan
        ' and count as compatible.
        If b.DbMisBasePuro_get() <> "" And Not (b.tipo = 1) And LineaApp <> "" And LineaApp <> "ETHERNET" And BitRateApp <> 0 Then
            For Each win As CtrlWinClass In AppContext.AppState.WindowCollection
                If win.windowindex = WindowIndex Then
                    If win.CtrlAggiornabile Then
                        If win.DbMisBasePuro_get() <> "" Then
                            If Not (win.tipo = 1) And win.DbMisBasePuro_get() <> "" Then
                                If AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(win.DbMisBasePuro_get()).LineString_Application <> "" And AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(win.DbMisBasePuro_get()).BitRate_Application <> 0 Then
                                    ' Other controls whose device has an empty line or zero bit
                                    ' rate are ignored; the first mismatch ends the scan.
                                    If LineaApp <> AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(win.DbMisBasePuro_get()).LineString_Application Or Not (BitRateApp = AppContext2.AppContext.CommBoards(0).ECTCommObj.DevIDVAR(win.DbMisBasePuro_get()).BitRate_Application) Then
                                        Compatibile = False
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End If
        Return Compatibile
    End Function

    ''' <summary>
    ''' True only if every selected control in the whole collection passes HasCompatibleDevice; with
    ''' nothing selected it returns True.
    ''' </summary>
    Private Function AllSelectedCompatible() As Boolean
        Dim Compatibile As Boolean = True
        Dim azla As Integer = AppContext.AppState.WindowCollection.Count
        For windrif As Integer = 1 To azla
            Dim aux As CtrlWinClass = AppContext.AppState.WindowCollection.Item(windrif)
            If aux.Selected Then
                If Not HasCompatibleDevice(aux) Then
                    Compatibile = False
                    Exit For
                End If
            End If
        Next windrif
        Return Compatibile
    End Function

    ''' <summary>
    ''' Gives every selected, updatable control of this window the posx of b, so they line up in one
    ''' column; posy only goes through the lock-aware adjustment. Undo is recorded before the change
    ''' and redo after arranging, for each control.
    ''' </summary>
    Public Sub AlignColumnToControl(ByVal b As CtrlWinClass)
        If HasSelectedControl() = False Then Return
        Dim fbut As System.Windows.Forms.Control
        Dim esiste As Boolean
        For Each win As CtrlWinClass In AppContext.AppState.WindowCollection
            If win.windowindex = WindowIndex Then
                If win.CtrlAggiornabile Then
                    If win.Selected Then
                        AddInUndo(win)
                        win.posx = b.posx
                        win.posy = Common.WindowManager.GET_POSY_WITH_LOCK_CONSIDERATION(win.posy)
                        fbut = New System.Windows.Forms.Control
                        Call TryGetControl(win.MyKeyInCollection, esiste, fbut)
                        ' A control whose form control is missing keeps its new position and undo
                        ' entry but gets no redo snapshot.
                        If esiste Then
                            fbut.Visible = True
                            ArrangeControl(False, win, -1, False, True, True)
                            RecordRedo(win)
                        End If
                    End If
                End If
            End If
        Next
        ' Boundary, mask and group status are refreshed after all controls have moved, then the
        ' selection is rebuilt and the outside and stacked checks run again.
        Call Common.WindowManager.ControlliRadiciOutOfBoundaryWinCorrente(WindowIndex)
        ControlValidation.BitMaskHelper.RefreshMasks()
        UpdateGroupStatus()
        AppContext.AppState.ActiveDialogWindow(WindowIndex).StatoDatiModificati = True
        PendingUpdates.Clear()
        RebuildSelection(3, False)
        If SelectOutsideControls(True, False) Then
        End If
        If SelectStackedControls(True) Then
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AlignColumnToControl: the selected, updatable controls take the posy of b and line
    ''' up in one row, while posx goes through the lock-aware adjustment.
    ''' </summary>
    Public Sub AlignRowToControl(ByVal b As CtrlWinClass)
        If HasSelectedControl() = False Then Return
        Dim fbut As System.Windows.Forms.Control
        Dim esiste As Boolean
        For Each win As CtrlWinClass In AppContext.AppState.WindowCollection
            If win.windowindex = WindowIndex Then
                If win.CtrlAggiornabile Then
                    If win.Selected Then
                        AddInUndo(win)
                        win.posx = Common.WindowManager.GET_POSX_WITH_LOCK_CONSIDERATION(win.posx)
                        win.posy = b.posy
                        fbut = New System.Windows.Forms.Control
                        Call TryGetControl(win.MyKeyInCollection, esiste, fbut)
                        If esiste Then
                            fbut.Visible = True
                            ArrangeControl(False, win, -1, False, True, True)
                            RecordRedo(win)
                        End If
                    End If
                End If
            End If
        Next
        ' Same follow-up as the column alignment: boundaries, masks and group status, the modified
        ' flag, then rebuilding the selection.
        Call Common.WindowManager.ControlliRadiciOutOfBoundaryWinCorrente(WindowIndex)
        ControlValidation.BitMaskHelper.RefreshMasks()
        UpdateGroupStatus()
        AppContext.AppState.ActiveDialogWindow(WindowIndex).StatoDatiModificati = True
        PendingUpdates.Clear()
        RebuildSelection(3, False)
        If SelectOutsideControls(True, False) Then
        End If
        If SelectStackedControls(True) Then
        End If
    End Sub

End Class
End Namespace
