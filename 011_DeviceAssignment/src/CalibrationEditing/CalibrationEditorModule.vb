' Tracks calibrations that other clients are editing, shows them in the main menu's
' CalibrationsBeingEdited dropdown, and runs undo, redo, save and finishing steps against the
' device. Incoming events go to RegisterEdit, RecordChange and ReleaseEdit, which find or create a
' CalibrationSession in the shared Sessions list and then rebuild the menu through RefreshMenu and
' UpdateMenuItems. Each menu item's Tag holds the session's GetKey text, which is how the click
' handlers find their session again. Device work in CalibrationSession reloads the device XML,
' starts the comm server, locks it where needed, checks the table password with
' ValidateCalibrationWrite, and brackets writes with SCO_EnWren and SCO_DisWren. Device buffers
' are one-based throughout (index 0 unused), except what TryReadBytes returns.
Option Explicit On

Imports TalvaLor
Imports CalneZa
Imports EvneZa = CalneZa.EvneZa
Imports CalneZa.EvneZa
Imports EctMain

Namespace CalibrationEditing
    Partial Module CalibrationEditorModule

        ''' <summary>
        ''' When True, ChooseSaveFileName adds the XML variant of the calibration format (TABX, LRNX
        ''' or ECFX) to the save filter, next to the plain format for the session's calibration
        ''' type.
        ''' </summary>
        Public XmlFormatsEnabled As Boolean = True
        Public PendingBatches As New List(Of PendingWriteBatch)
        ''' <summary>
        ''' One entry per calibration being edited. RegisterEdit is the only place that adds
        ''' entries, while ReleaseEdit, ClearClientEdits and RemoveAllSessions remove them. Incoming
        ''' events are matched to entries with UguaglianzaDatiEditazioneCalibrazione, and menu
        ''' clicks are matched with GetKey.
        ''' </summary>
        Public Sessions As New List(Of CalibrationSession)

        ''' <summary>
        ''' Scans candidates 1 to 1000 and returns the first one that no session's EditData.Index
        ''' holds. For example, used indexes {1, 2, 4} give 3. If all 1000 are taken the loop ends
        ''' with freeIndex still at its default, so 0 is returned. Every candidate rescans the whole
        ''' Sessions list.
        ''' </summary>
        Public Function FirstFreeIndex() As Integer
            Dim freeIndex As Integer
            Dim candidate As Integer = 1
            Dim found As Boolean
            Dim session As CalibrationSession
            Do
                found = False
                session = Nothing
                For Each session In Sessions
                    If session.EditData.Index = candidate Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then
                    freeIndex = candidate
                    Exit Do
                End If
                ' The candidate grows only after a full scan has found it in use, so the loop
                ' always ends at a free value or after 1000.
                candidate += 1
            Loop While candidate <= 1000
            Return freeIndex
        End Function

        ''' <summary>
        ''' Handles a client starting, or repeating, an edit on a calibration. Events from client ID
        ''' 1 are dropped; ApplyUndoRedo stamps its own broadcasts with that ID. ClientGuids is
        ''' indexed directly by ECTModifierClientID, and the constructor makes only indexes 0 to 3,
        ''' so any other ID would fail on the list lookup.
        ''' </summary>
        Public Sub RegisterEdit(ByVal e As EvneZa.PassaggioDatiEditazioneCalibrazione)
            If e.ECTModifierClientID = 1 Then Exit Sub
            ' The debug line is code 1000, followed by the editor object's GUID, device name and
            ' descriptor, each separated by "; ". It is sent before the validity check below, so
            ' events later rejected for a blank name or index 0 are still logged.
            Dim message As String = CStr(1000)
            message &= "; "
            message &= New String(e.ECTObjectGUID).Trim
            message &= "; "
            message &= New String(e.FullDeviceName).Trim
            message &= "; "
            message &= New String(e.Descriptor).Trim
            MessageModule.SendDebugMessage(1, message)
            ' A session needs a non-blank device name and a non-zero 1-based index.
            ' SaveCalibration later uses that index minus one to pick a MemoryMap row, so index 0
            ' must not reach a session.
            If New String(e.FullDeviceName).Trim = "" Or e.CalibrationIndex1based = 0 Then Exit Sub
            Dim found As Boolean = False
            Dim session As CalibrationSession = Nothing
            For Each session In Sessions
                ' Only the first matching session is used. The GUID is added only if it is not
                ' already in that client's list, so a client repeating its registration does not
                ' raise GetPendingCount. The session is still broadcast again each time.
                If EvneZa.UguaglianzaDatiEditazioneCalibrazione(session.EditData, e) Then
                    If Not session.ClientGuids(e.ECTModifierClientID).Contains(New String(e.ECTObjectGUID)) Then session.ClientGuids(e.ECTModifierClientID).Add(New String(e.ECTObjectGUID))
                    PowerAndWindowMessaging.PowerAndWindowHelper.BroadcastCalibrationData(session)
                    found = True
                    Exit For
                End If
            Next
            If Not found Then
                ' A new session takes the event data as is, then gets its own start tick and the
                ' lowest free Index. RecordChange later copies fields one by one and leaves Index
                ' and StartTick out, so both stay as set here.
                Dim newSession As New CalibrationSession With {.EditData = e}
                newSession.EditData.StartTick = My.Computer.Clock.TickCount
                newSession.EditData.Index = FirstFreeIndex()
                ' The registering GUID goes into the list for its client ID. It counts toward
                ' GetPendingCount only when that ID is 2 or 3.
                newSession.ClientGuids(e.ECTModifierClientID).Add(New String(e.ECTObjectGUID))
                Sessions.Add(newSession)
                PowerAndWindowMessaging.PowerAndWindowHelper.BroadcastCalibrationData(newSession)
                ' MSG100 is filled with the four BuildMessage parameters of the new session.
                LogMessage(BuildMessage(newSession, "MSG100"))
            Else
                If Not session.ClientGuids(e.ECTModifierClientID).Contains(New String(e.ECTObjectGUID)) Then session.ClientGuids(e.ECTModifierClientID).Add(New String(e.ECTObjectGUID))
            End If
            ' The refresh runs whether a session was found or created, so a new session gets its
            ' menu item and submenu right away.
            RefreshMenu()
        End Sub

        ''' <summary>
        ''' Looks up localized text for messageKey in the "MsgBox" section. The four parameters, in
        ''' order, are the trimmed device name, the calibration type name, the trimmed descriptor
        ''' and the 1-based index as text.
        ''' </summary>
        Public Function BuildMessage(ByVal session As CalibrationSession, ByVal messageKey As String) As String
            Dim parameters() As String = New String() {New String(session.EditData.FullDeviceName).Trim, ECTCalibrationMethods.CalibrationTypeName(session.EditData.CalibrationType), New String(session.EditData.Descriptor).Trim, CStr(session.EditData.CalibrationIndex1based).Trim}
            Return MainMenuStartup.GetTaskText("MsgBox", messageKey, parameters)
        End Function

        Private Sub LogMessage(ByVal message As String)
        End Sub

        ''' <summary>
        ''' Brings the dropdown in line with Sessions. MainMenuStartup.ReloadPending is used here as
        ''' a shown/hidden flag, so Visible and the form Refresh change only when the list goes from
        ''' empty to non-empty or back. It first drops a stale item, then adds missing ones, then
        ''' updates the toolbar overflow.
        ''' </summary>
        Public Sub RefreshMenu()
            If Sessions.Count = 0 Then
                If MainMenuStartup.ReloadPending Then
                    MainMenuStartup.ReloadPending = False
                    My.Forms.MainMenuForm.CalibrationsBeingEdited.Visible = False
                    My.Forms.MainMenuForm.Refresh()
                End If
                ' With no sessions, every dropdown item is cleared, including any whose tag still
                ' matches a session.
                My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Clear()
            Else
                If Not MainMenuStartup.ReloadPending Then
                    MainMenuStartup.ReloadPending = True
                    My.Forms.MainMenuForm.CalibrationsBeingEdited.Visible = True
                    My.Forms.MainMenuForm.Refresh()
                End If
                ' Looks for an item whose Tag matches no session's key. The loop's upper bound is
                ' fixed when the loop starts, so after RemoveAt shifts the items the loop has to
                ' exit. At most one stale item is removed per call; others wait for later calls.
                For index As Integer = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
                    Dim itemTag As String = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(index), ToolStripMenuItem).Tag)
                    Dim found As Boolean = False
                    For Each session As CalibrationSession In Sessions
                        Dim sessionKey As String = session.GetKey()
                        If sessionKey = itemTag Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.RemoveAt(index)
                        Exit For
                    End If
                Next
                ' Adds an item for each session whose key no item's Tag holds. The text is
                ' "key[n]", where n is GetPendingCount at creation; for example, two GUIDs for
                ' clients 2 and 3 give "[2]". Items that already exist keep their text.
                For Each session As CalibrationSession In Sessions
                    Dim sessionKey As String = session.GetKey()
                    Dim found As Boolean = False
                    For itemIndex As Integer = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
                        Dim itemTag As String = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).Tag)
                        If itemTag = sessionKey Then
                            found = True
                            Exit For
                        End If
                    Next
                    If Not found Then
                        ' The Tag carries the session key. UpdateMenuItems copies it to the undo
                        ' and redo items so that all three click handlers can find the session.
                        Dim newItem As New ToolStripMenuItem With {.Text = sessionKey & "[" & CStr(session.GetPendingCount()).Trim & "]", .Tag = sessionKey}
                        newItem.ToolTipText = CStr(newItem.Tag)
                        newItem.Visible = True
                        newItem.BackColor = Color.Gold
                        My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Add(newItem)
                        ' The submenu is built only after the item is in the dropdown.
                        ' UpdateMenuItems finds the item by tag and does nothing when it is
                        ' absent.
                        UpdateMenuItems(session)
                    End If
                Next
            End If
            MainMenuStartup.UpdateToolbarOverflow()
        End Sub

        ''' <summary>
        ''' Reverses RegisterEdit for one editor object. With skipCleanup True, debug code 1150 is
        ''' sent instead of 1100 and CleanupIfEmpty is not called, so no device sync or password
        ''' reset happens. The session is still dropped once clients 2 and 3 hold no GUIDs.
        ''' </summary>
        Public Sub ReleaseEdit(ByVal e As EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal skipCleanup As Boolean)
            If e.ECTModifierClientID = 1 Then Exit Sub
            Dim message As String
            If Not skipCleanup Then
                message = CStr(1100)
            Else
                message = CStr(1150)
            End If
            message &= "; "
            message &= New String(e.ECTObjectGUID).Trim
            message &= "; "
            message &= New String(e.FullDeviceName).Trim
            message &= "; "
            message &= New String(e.Descriptor).Trim
            MessageModule.SendDebugMessage(1, message)
            ' The same validity rule as RegisterEdit applies, so only events that could have
            ' created a session can release one.
            If New String(e.FullDeviceName).Trim = "" Or e.CalibrationIndex1based = 0 Then Exit Sub
            For Each session As CalibrationSession In Sessions
                If EvneZa.UguaglianzaDatiEditazioneCalibrazione(session.EditData, e) Then
                    ' Only this editor object's GUID leaves this client's list. Other GUIDs of the
                    ' same client keep the session alive.
                    If session.ClientGuids(e.ECTModifierClientID).Contains(New String(e.ECTObjectGUID)) Then session.ClientGuids(e.ECTModifierClientID).Remove(New String(e.ECTObjectGUID))
                    If Not skipCleanup Then session.CleanupIfEmpty()
                    ' With no pending GUIDs left, MSG101 is built and the session is removed. The
                    ' Exit For that follows is needed, because removing from Sessions inside its
                    ' own For Each would make the next step of the enumerator fail.
                    If session.GetPendingCount() = 0 Then
                        LogMessage(BuildMessage(session, "MSG101"))
                        Sessions.Remove(session)
                    End If
                    Exit For
                End If
            Next
            RefreshMenu()
        End Sub

        ''' <summary>
        ''' Drops every GUID one client holds in every session, for example when that client goes
        ''' away. A session left with no GUIDs from clients 2 and 3 is cleaned up and removed.
        ''' Because removal inside For Each ends that enumeration, the scan restarts from the first
        ''' session after each removal. A session already cleared for this client has count 0 and is
        ''' skipped on later passes.
        ''' </summary>
        Public Sub ClearClientEdits(ByVal clientId As Integer)
            Dim removed As Boolean = False
            Do
                removed = False
                For Each session As CalibrationSession In Sessions
                    If session.ClientGuids(clientId).Count > 0 Then
                        session.ClientGuids(clientId).Clear()
                        session.CleanupIfEmpty()
                        If session.GetPendingCount() = 0 Then
                            LogMessage(BuildMessage(session, "MSG101"))
                            Sessions.Remove(session)
                            ' The menu is refreshed once per removed session. If no session is
                            ' removed, no refresh happens at all.
                            RefreshMenu()
                            removed = True
                            Exit For
                        End If
                    End If
                Next
            Loop While removed
        End Sub

        ''' <summary>
        ''' Marks each matching session as unmodified and empties its undo history, then rebuilds
        ''' its submenu. UpdateMenuItems then drops the separator, undo and redo items. Unlike the
        ''' other event handlers, this one does not skip client ID 1 and does not stop at the first
        ''' match.
        ''' </summary>
        Public Sub ResetSessionState(ByVal e As EvneZa.PassaggioDatiEditazioneCalibrazione)
            If New String(e.FullDeviceName).Trim = "" Or e.CalibrationIndex1based = 0 Then Exit Sub
            For Each session As CalibrationSession In Sessions
                If EvneZa.UguaglianzaDatiEditazioneCalibrazione(session.EditData, e) Then
                    If session.Modified Then session.Modified = False
                    ' With the steps gone, the position must go back to 0 to stay within 0 to
                    ' UndoSteps.Count.
                    session.UndoSteps.Clear()
                    session.UndoPosition = 0
                    UpdateMenuItems(session)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Click handler that UpdateMenuItems attaches to the undo item. The item's Tag is the
        ''' parent item's tag, which is the session key. The first session with that key undoes one
        ''' step, and a tag that matches no session does nothing.
        ''' </summary>
        Public Sub OnUndoClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim tag2 As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)

            Dim trovato As Boolean
            trovato = False
            For i As Integer = 0 To Sessions.Count - 1
                Dim Ogg As CalibrationSession = Sessions(i)
                Dim currentstring As String
                currentstring = Ogg.GetKey()
                If currentstring = tag2 Then
                    Ogg.ApplyUndoRedo(True)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Click handler for the save item. It uses the same tag-to-session lookup as the undo and
        ''' redo handlers and starts SaveCalibration for the first session found.
        ''' </summary>
        Public Sub OnSaveClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim tag2 As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)
            Dim selected As CalibrationSession = Nothing
            Dim trovato As Boolean = False
            For i As Integer = 0 To Sessions.Count - 1
                Dim Ogg As CalibrationSession = Sessions(i)
                Dim currentstring As String
                currentstring = Ogg.GetKey()
                If currentstring = tag2 Then
                    selected = Ogg
                    Exit For
                End If
            Next
            If selected Is Nothing Then Exit Sub
            selected.SaveCalibration()
        End Sub

        ''' <summary>
        ''' Reads size bytes at address and returns them zero-based in data. ReadMemoryBlock works
        ''' with one-based buffers, so the result is shifted down by one slot: data(0) comes from
        ''' IBUFFER(1). A size of 0 returns True and leaves data untouched.
        ''' </summary>
        Public Function TryReadBytes(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByRef data As Byte()) As Boolean
            If size = 0 Then
                Return True
            End If
            Dim IBUFFER(0 To size) As Byte
            Dim returnvalue As Boolean
            ' ReadMemoryBlock replaces IBUFFER only after every block has been read in full. On an
            ' early failure IBUFFER keeps its zeroed size+1 slots, so data is filled with zeros
            ' and False is returned.
            returnvalue = ReadMemoryBlock(deviceKey, address, size, True, IBUFFER)
            ReDim data(0 To size - 1)
            Array.ConstrainedCopy(IBUFFER, 1, data, 0, size)
            Return returnvalue

        End Function

        ''' <summary>
        ''' Click handler for the redo item. It works like OnUndoClicked but calls
        ''' ApplyUndoRedo(False) on the first session whose key equals the Tag.
        ''' </summary>
        Public Sub OnRedoClicked(ByVal sender As Object, ByVal e As EventArgs)
            Dim tag2 As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag)

            Dim trovato As Boolean
            trovato = False
            For i As Integer = 0 To Sessions.Count - 1
                Dim Ogg As CalibrationSession = Sessions(i)
                Dim currentstring As String
                currentstring = Ogg.GetKey()
                If currentstring = tag2 Then
                    Ogg.ApplyUndoRedo(False)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds or updates the submenu under the session's dropdown item. The layout is fixed:
        ''' index 0 is save, 1 a separator, 2 undo and 3 redo. Items 1 to 3 exist only while the
        ''' session has undo steps.
        ''' </summary>
        Public Sub UpdateMenuItems(ByVal session As CalibrationSession)
            ' StartCommServer is used as a probe. On success the edit items are made visible and
            ' the server is stopped again with the same flag; on failure EditMenuVisible is set to
            ' False so the items below are hidden.
            Dim boolIcona2 As Boolean = MainMenuStartup.StartCommServer()
            If boolIcona2 = True Then
                Preferences.Options.SetEditMenuVisible(True)
                MainMenuStartup.StopCommServer(boolIcona2)
            Else
                Preferences.Options.EditMenuVisible = False
            End If

            Dim itemIndex As Integer
            Dim trovato As Boolean

            Dim indexTab As Integer
            trovato = False
            For indexTab = 0 To My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems.Count - 1
                Dim currentstring As String
                currentstring = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(indexTab), ToolStripMenuItem).Tag)
                Dim cerco As String = session.GetKey()
                If cerco = currentstring Then
                    trovato = True
                    itemIndex = indexTab
                    Exit For

                End If
            Next indexTab
            ' If no dropdown item carries the session key, nothing is built. RefreshMenu adds the
            ' item before calling here.
            If trovato = False Then Exit Sub
            Dim saveIndex As Integer
            Dim separatorIndex As Integer
            Dim undoIndex As Integer
            Dim redoIndex As Integer
            saveIndex = 0
            separatorIndex = 1
            undoIndex = 2
            redoIndex = 3
            ' The save item is created and given its handler only when the submenu is empty. Later
            ' calls only change its visibility, so the Click handler is never attached twice.
            If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Count = 0 Then
                CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Add(Resources2.LanguageHelper.GetMenuText("MainMenuForm", "BARMENU_SAVECALIBRATION", Nothing))

                CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Item(saveIndex).Tag = session.GetKey()
                CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Item(saveIndex).Visible = Preferences.Options.EditMenuVisible
                AddHandler CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(saveIndex).Click, AddressOf OnSaveClicked
            Else
                CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Item(saveIndex).Visible = Preferences.Options.EditMenuVisible
            End If

            ' With no history, the redo, undo and separator items are removed from the highest
            ' index down. That order keeps the lower indexes valid after each RemoveAt. Any
            ' exception during removal is ignored.
            If (session.UndoSteps.Count = 0) Then
                session.UndoPosition = 0
                Try
                    If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Count > redoIndex Then
                        DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.RemoveAt(redoIndex)
                    End If
                    If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Count > undoIndex Then
                        DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.RemoveAt(undoIndex)
                    End If
                    If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Count > separatorIndex Then
                        DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.RemoveAt(separatorIndex)
                    End If
                Catch ex As Exception
                End Try
            Else

                ' A count of 1 means only the save item exists. The separator, undo and redo items
                ' are then added in index order, so they land at 1, 2 and 3 as the constants
                ' expect. Undo and redo take the parent item's Tag so their handlers find the
                ' session, and their handlers are attached only at creation.
                If DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Count = 1 Then
                    Dim Separator1 As New ToolStripSeparator
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Add(Separator1)
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(separatorIndex).Visible = Preferences.Options.EditMenuVisible

                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Add("undo: " & session.UndoPosition)
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Tag = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).Tag
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).ToolTipText = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Tag)
                    AddHandler DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Click, AddressOf OnUndoClicked

                    ' The & operator binds more loosely than -, so the text shows UndoSteps.Count
                    ' minus UndoPosition. For example, 5 steps at position 3 give "redo: 2".
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems.Add("redo: " & session.UndoSteps.Count - session.UndoPosition)
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Tag = DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).Tag
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).ToolTipText = CStr(DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Tag)
                    AddHandler DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Click, AddressOf OnRedoClicked
                Else

                    ' Otherwise all four items are assumed to exist, and only the separator's
                    ' visibility and the two counts are refreshed.
                    DirectCast(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(separatorIndex).Visible = Preferences.Options.EditMenuVisible

                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Text = "undo: " & session.UndoPosition
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Text = "redo: " & session.UndoSteps.Count - session.UndoPosition
                End If
                ' Undo is enabled while at least one step is applied, and redo while steps exist
                ' beyond the position. For example, 3 steps at position 3 enable undo and disable
                ' redo, while position 0 does the reverse.
                If session.UndoPosition = 0 Then
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Enabled = False
                Else
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(undoIndex).Enabled = True
                End If
                If session.UndoSteps.Count - session.UndoPosition = 0 Then
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Enabled = False
                Else
                    CType(My.Forms.MainMenuForm.CalibrationsBeingEdited.DropDownItems(itemIndex), ToolStripMenuItem).DropDownItems(redoIndex).Enabled = True
                End If
            End If
        End Sub

        ''' <summary>
        ''' Records a change that a client made to a matching session. It sets Modified, adds the
        ''' client's GUID, pushes an undo step when changes is not Nothing, copies the event into
        ''' EditData, and broadcasts to the other clients. Events from client ID 1, blank device
        ''' names and index 0 are ignored, and an event matching no session leaves everything
        ''' unchanged.
        ''' </summary>
        Public Sub RecordChange(ByVal e As EvneZa.PassaggioDatiEditazioneCalibrazione, ByVal changes() As EvneZa.ModifiedByteInfo)
            If e.ECTModifierClientID = 1 Then Exit Sub
            If New String(e.FullDeviceName).Trim = "" Or e.CalibrationIndex1based = 0 Then Exit Sub
            Dim found As Boolean = False
            Dim session As CalibrationSession = Nothing
            For Each session In Sessions
                If EvneZa.UguaglianzaDatiEditazioneCalibrazione(session.EditData, e) Then
                    session.Modified = True
                    If Not session.ClientGuids(e.ECTModifierClientID).Contains(New String(e.ECTObjectGUID)) Then session.ClientGuids(e.ECTModifierClientID).Add(New String(e.ECTObjectGUID))
                    If changes IsNot Nothing Then
                        ' A new step drops the redo branch. At position 0 the whole list is
                        ' cleared; otherwise the steps from UndoPosition to the end are removed.
                        ' For example, 5 steps at position 3 lose zero-based steps 3 and 4, the
                        ' new step is appended, and the list ends with 4 steps at position 4.
                        If session.UndoPosition = 0 Then
                            session.UndoSteps.Clear()
                        Else
                            If session.UndoSteps.Count > session.UndoPosition Then session.UndoSteps.RemoveRange(session.UndoPosition, session.UndoSteps.Count - session.UndoPosition)
                        End If
                        Dim undoEntry As New UndoStep(changes)
                        session.UndoSteps.Add(undoEntry)
                        ' The position now points past the last step, so undo applies the new step
                        ' next and redo has nothing to apply.
                        session.UndoPosition = session.UndoSteps.Count
                        UpdateMenuItems(session)
                    End If
                    ' Fields are copied one by one, and Index and StartTick are not in the list,
                    ' so the session keeps them. After the copy, EditData carries the sending
                    ' client's ID and GUID and the changed memory area of this event.
                    session.EditData.ECTObjectGUID = e.ECTObjectGUID
                    session.EditData.ChangedMemoryAreaStartAddress = e.ChangedMemoryAreaStartAddress
                    session.EditData.ChangedMemoryAreaSize = e.ChangedMemoryAreaSize
                    session.EditData.FullDeviceName = e.FullDeviceName
                    session.EditData.CalibrationType = e.CalibrationType
                    session.EditData.Descriptor = e.Descriptor
                    session.EditData.CalibrationIndex1based = e.CalibrationIndex1based
                    session.EditData.CalibrationStartAddress = e.CalibrationStartAddress
                    session.EditData.CalibrationSize = e.CalibrationSize
                    session.EditData.DD_ByteUpdateDelay = e.DD_ByteUpdateDelay
                    session.EditData.DD_PageSize = e.DD_PageSize
                    session.EditData.ECTModifierClientID = e.ECTModifierClientID
                    PowerAndWindowMessaging.PowerAndWindowHelper.BroadcastCalibrationDataExceptClient(session)
                    found = True
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Empties Sessions. The GUIDs of clients 2 and 3 are cleared first so that CleanupIfEmpty
        ''' sees a pending count of 0 and runs its sync and password reset for each session. The
        ''' outer loop restarts after every removal because Remove inside For Each ends the
        ''' enumeration. The menu is not refreshed here.
        ''' </summary>
        Public Sub RemoveAllSessions()
            Dim removed As Boolean = True
            Do While (removed = True)
                removed = False
                For Each session As CalibrationSession In Sessions
                    session.ClientGuids(2).Clear()
                    session.ClientGuids(3).Clear()
                    session.CleanupIfEmpty()
                    Sessions.Remove(session)
                    removed = True
                    Exit For
                Next
            Loop

        End Sub

        ''' <summary>
        ''' Reads size bytes from the device through
        ''' SCO_Download_All_From_ECU_Memory_To_Base1_Buffer and returns them one-based in data(0 To
        ''' x), with data(0) unused. A failed call, or a block shorter than requested, returns False
        ''' at once and leaves data as the caller passed it.
        ''' </summary>
        Public Function ReadMemoryBlock(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer, ByVal boolVerificaDatiLocked As Boolean, ByRef data As Byte()) As Boolean
            Dim returnvalue = False
            Dim dimBuffer As Integer
            ' Blocks are 128 bytes. When size exceeds 4096, the whole size is read as a single
            ' block.
            If size > 4096 Then
                dimBuffer = size
            Else
                dimBuffer = 128
            End If

            Dim readCount As Integer

            Dim x, i, j, ciclo, blocchi_residui As Integer

            Dim ECUContent() As Byte
            ReDim ECUContent(0 To -1)

            Dim variabile As Boolean
            Dim bytesRequested As Integer

            Dim swBuffer() As Byte

            returnvalue = False

            ReDim swBuffer(0 To -1)

            If dimBuffer = 0 Then Exit Function

            If address < 0UL Or size <= 0 Then Exit Function

            j = dimBuffer

            ' ciclo is the number of full blocks, because Int floors the quotient, and
            ' blocchi_residui is what is left over. For example, size 300 gives 2 blocks of 128
            ' and a remainder of 44.
            ciclo = CInt(Int(size / j))

            blocchi_residui = size - (j * ciclo)

            ' swBuffer has slots 0 to size, and bytes are stored from index 1, keeping the
            ' one-based layout used by all buffers here.
            ReDim swBuffer(0 To size)

            For i = 1 To ciclo
                ' A call counts as successful only when it returns 1.
                variabile = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(boolVerificaDatiLocked, deviceKey, address, dimBuffer, ECUContent) = 1

                If variabile = False Then
                    Return variabile
                End If

                ' ECUContent is treated as one-based: its UBound must equal the requested count,
                ' and the copy starts at its index 1.
                readCount = UBound(ECUContent)

                If readCount <> dimBuffer Then
                    variabile = False
                    Return variabile
                End If
                ' x counts the bytes gathered so far, so writing at x + 1 appends right after
                ' them. The device address advances by one block for each pass.
                Array.ConstrainedCopy(ECUContent, 1, swBuffer, x + 1, readCount)

                x += readCount

                address += dimBuffer
                bytesRequested = i * dimBuffer
            Next

            ' The remainder is read the same way. In the example above this is 44 bytes at the
            ' address reached after 256 bytes, so x ends at 300.
            If blocchi_residui > 0 Then
                variabile = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Download_All_From_ECU_Memory_To_Base1_Buffer(boolVerificaDatiLocked, deviceKey, address, blocchi_residui, ECUContent) = 1

                If variabile = False Then
                    Return variabile
                End If

                readCount = UBound(ECUContent)
                If readCount <> blocchi_residui Then
                    variabile = False
                    Return variabile
                End If

                Array.ConstrainedCopy(ECUContent, 1, swBuffer, x + 1, readCount)
                x += readCount
            End If

            ReDim data(0 To x)

            ' Copying x bytes from index 1 to index 1 keeps the result one-based, with exactly x
            ' data slots.
            Array.ConstrainedCopy(swBuffer, 1, data, 1, x)

            returnvalue = variabile

            Return returnvalue

        End Function

        ''' <summary>
        ''' Checks access to a calibration table when the device data holds a password field. With
        ''' an empty field it returns True at once. Otherwise the absolute start address is turned
        ''' into a map address, and the outcome of OpenMapWithPassword is returned.
        ''' </summary>
        Public Function ValidateCalibrationWrite(ByVal containerDataSet As DataSet, ByVal deviceKey As String, ByVal startAddress As ULong, ByVal calibrationIndex As Integer, ByVal calibrationType As Integer) As Boolean
            Dim passwordField As String = MainMenuStartup.ServerNodes(0).ECTCommObj.ContenutoCampoGetPassSt(containerDataSet)
            Dim csiField As String = MainMenuStartup.ServerNodes(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(containerDataSet)
            Dim variableSize As Integer
            If passwordField <> "" Then
                Dim baseAddress As New AddressS
                baseAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, deviceKey, "", "", EvneZa.ContenutoCampoStpp(csiField), variableSize)
                Dim mapRows() As DataRow
                Dim ammStart As AddressS
                Dim delta As Long
                Dim mapAddress As AddressS
                ' If the base address from the csi field cannot be resolved, message 32 is shown
                ' and False is returned without trying the password.
                If Not baseAddress.IsOK Then
                    Dim noParams(-1) As String
                    MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 32, noParams)
                    Return False
                Else
                    ' The first MemoryMap row of this calibration type gives the AMM start, and
                    ' delta is that start minus the base address. For example, with a base of
                    ' &H1000 and an AMM start of &H1400, delta is &H400, so a start address of
                    ' &H1800 maps to &H1400. A start address below delta leaves the map address
                    ' initialized instead.
                    mapRows = containerDataSet.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(calibrationType)))
                    ammStart = New AddressS
                    If mapRows.Length > 0 Then ammStart = MainMenuStartup.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(True, deviceKey, mapRows(0), "XA_AMMStartAddress")
                    delta = CLng(ammStart.ReadOnlyAddressValue) - CLng(baseAddress.ReadOnlyAddressValue)
                    mapAddress = New AddressS
                    If Not (startAddress < delta) Then
                        mapAddress.SetAddress(startAddress - delta)
                    Else
                        mapAddress.Initialize()
                    End If
                    ' passwordField is passed as the mapFilename argument, and the device password
                    ' is not set (False).
                    Return OpenMapWithPassword(deviceKey, calibrationType, calibrationIndex, passwordField, mapAddress, False)
                End If
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns True with no action when deviceKey or mapFilename is empty, and treats itemId 0
        ''' as 1. When Check_Parola_Tabelle passes, the result is that of ApriMappa; otherwise it is
        ''' False. If the check reports a forced password, CalibrationPasswordHasChanged is sent
        ''' with the type, the item and the main menu manager name.
        ''' </summary>
        Public Function OpenMapWithPassword(ByVal deviceKey As String, ByVal calibrationType As Integer, ByVal itemId As Integer, ByVal mapFilename As String, ByVal mapAddress As AddressS, Optional ByVal settaParolaDispositivo As Boolean = True) As Boolean
            Dim out_pswd_value As Boolean
            Dim good5KWGNp3m As Boolean = True
            If deviceKey = "" Then Return good5KWGNp3m
            If mapFilename = "" Then Return good5KWGNp3m
            If itemId = 0 Then itemId = 1
            Dim out_pswd_forced As Boolean = False
            If MainMenuStartup.CalibrationEditor.Check_Parola_Tabelle(CType(My.Forms.MainMenuForm, Form).Text, True, MainMenuStartup.ServerNodes(0).ECTCommObj, deviceKey, mapAddress.ReadOnlyAddressValue, CShort(itemId), Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, settaParolaDispositivo, out_pswd_value, out_pswd_forced) Then
                good5KWGNp3m = MainMenuStartup.ServerNodes(0).ECTCommObj.ApriMappa(deviceKey, mapFilename, itemId, True)
                If out_pswd_forced = True Then
                    ProcessAndWindowModule.CalibrationPasswordHasChanged(calibrationType, itemId, WindowStateNotifier.WindowNotifier.GetMainMenuManagerName())
                End If
            Else  'non sblocca
                good5KWGNp3m = False
            End If
            Return good5KWGNp3m
        End Function

        ''' <summary>
        ''' Triggers an ECU reset through the XA_ResetECUAddress field of calibration type 3, if the
        ''' MemoryMap table has that column. After a yes/no prompt (78), &amp;H10 is written to the
        ''' resolved address. After 100 ms the value is read back, message 76 or 77 reports the
        ''' result, and 0 is written back.
        ''' </summary>
        Public Sub ResetEcuAddress(ByVal ownerForm As Form, ByVal containerDataSet As DataSet, ByVal deviceKey As String)
            Dim memoryMapTable = containerDataSet.Tables("MemoryMap")
            Dim ColumnName As String = "XA_ResetECUAddress"
            Dim variableSize As Integer
            If memoryMapTable.Columns.Contains(ColumnName) Then
                ' The rows of type 3 are taken in ascending Counter order before being split into
                ' the four download/upload sets.
                Dim CalibrationTypeRows() As DataRow = containerDataSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC")
                Dim FullDR_download_scrivibili_EDIT() As DataRow
                Dim FullDR_download_scrivibili_NO_EDIT() As DataRow
                Dim FullDR_upload_leggibili_EDIT() As DataRow
                Dim FullDR_upload_leggibili_NO_EDIT() As DataRow
                ReDim FullDR_download_scrivibili_EDIT(-1)
                ReDim FullDR_download_scrivibili_NO_EDIT(-1)
                ReDim FullDR_upload_leggibili_EDIT(-1)
                ReDim FullDR_upload_leggibili_NO_EDIT(-1)
                MainMenuStartup.SharedData.RicavaInsiemi_download_upload_editable_exportable(CalibrationTypeRows, 3, FullDR_download_scrivibili_EDIT, FullDR_download_scrivibili_NO_EDIT, FullDR_upload_leggibili_EDIT, FullDR_upload_leggibili_NO_EDIT)
                ' Only the first row of the readable, editable set returned above is used; with
                ' none, or no reset address in it, nothing is reset.
                If FullDR_upload_leggibili_EDIT.Length > 0 AndAlso Convert.ToString(FullDR_upload_leggibili_EDIT(0).Item(ColumnName)) <> "" Then
                    Dim messaggio(-1) As String
                    Dim result As MsgBoxResult

                    result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo, 78, messaggio)
                    If result = MsgBoxResult.Yes Then
                        Dim resetControl As New TalvaLor.CtrlWinClass
                        ' forzamento indirizzo per indirizzo dinamico
                        resetControl.VarAddressAndSize.VarSource.FullAddressProperty(True) = MainMenuStartup.ServerNodes(0).ECTCommObj.IndirizzoSToAssolutoDaContenuto(True, deviceKey, "", "", CStr(FullDR_upload_leggibili_EDIT(0).Item(ColumnName)), variableSize)

                        ' If the reset address cannot be resolved, a detailed communication error
                        ' is shown and nothing is written.
                        If resetControl.VarAddressAndSize.VarSource.FullAddressProperty(True).IsOK = False Then
                            MainMenuStartup.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(deviceKey, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.LanguageIndex, EvneZa.VoceDiDatabaseMenu(Resources2.LanguageHelper.CommonMenuData, "CommunicationErrorMessages", "DETAILED_ERROR_Reset_Address", MainMenuStartup.ProductName, Nothing), False)
                        Else
                            ' The variable's designed size from the address lookup sets how many
                            ' bytes the two writes and the read-back cover.
                            resetControl.VarAddressAndSize.VarSource.VariableDesignedSize(True) = variableSize
                            resetControl.DbMisBasePuro_set(deviceKey)
                            Dim ECUNewValue_long As UInteger = &H10

                            MainMenuStartup.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, resetControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, ECUNewValue_long, resetControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                            TimeModule.msPause(100)

                            Dim BytesBuffer() As Byte
                            ReDim BytesBuffer(0 To -1)
                            Dim readAddress As ULong
                            Dim indexX As Integer
                            Dim readOk As Boolean = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(True, deviceKey, resetControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, resetControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), indexX, readAddress, BytesBuffer)
                            ' Message 76 is shown when the byte at index 2 of the read-back equals
                            ' &H10 + 128, which is &H90 or 144. Any other value shows message 77.
                            If BytesBuffer(2) = ECUNewValue_long + 128 Then
                                Dim noParams(-1) As String
                                result = MainMenuStartup.ShowMessageBox(ownerForm, Resources2.LanguageHelper.CommonMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 76, noParams)
                            Else
                                Dim noParams(-1) As String
                                result = MainMenuStartup.ShowMessageBox(ownerForm, Resources2.LanguageHelper.CommonMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 77, noParams)
                            End If
                            ' Zero is written to the same address after either message, so the
                            ' reset value does not stay on the device.
                            ECUNewValue_long = 0
                            MainMenuStartup.ServerNodes(0).ECTCommObj.WriteCAN_numero_versioni(deviceKey, resetControl.VarAddressAndSize.VarSource.FullAddressProperty(True).ReadOnlyAddressValue, ECUNewValue_long, resetControl.VarAddressAndSize.VarSource.VariableDesignedSize(True), MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB)
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads size bytes and turns each of data(1) to data(size) into a character with Chr. If
        ''' the read returns any count other than size, the empty string is returned.
        ''' </summary>
        Public Function ReadVersionString(ByVal deviceKey As String, ByVal address As ULong, ByVal size As Integer) As String
            Dim data As Byte()
            Dim myReturn As String
            myReturn = ""

            ReDim data(0 To -1)
            Dim xresa0 As Boolean
            If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(True, deviceKey, address, size, data, xresa0) = size Then
                Dim contatore As Integer
                For contatore = 1 To size
                    myReturn += CStr(Chr(data(contatore)))
                Next
            End If
            Return myReturn
        End Function

        ''' <summary>
        ''' Writes len bytes from the zero-based array_byte to ECUAddress, then reads them back
        ''' until they match or about 500 ms have passed. The returned value is the result of that
        ''' check. Each pause is ByteUpdateDelay times the number of bytes just sent.
        ''' </summary>
        Public Function WriteBytesVerified(ByVal deviceKey As String, ByVal ECUAddress As ULong, ByVal array_byte() As Byte, ByVal len As Integer, ByVal pageSize As Integer, ByVal ByteUpdateDelay As Integer) As Boolean
            Dim IndirizzoMassimoAttuale As ULong
            Dim indexX As Integer
            Dim indicex2 As Integer
            Dim returnvalue As Boolean
            Dim errore As Boolean
            Dim Valori() As Byte
            Dim TempoCercatiInizio2 As Double
            Dim NTentativi As Integer

            ' Page sizes above 8 are capped at 8.
            If pageSize > 8 Then pageSize = 8   'non ammesso
            IndirizzoMassimoAttuale = ECUAddress
            ' When the data fits in one page, it goes out in one write from the one-based Valori,
            ' followed by a pause of ByteUpdateDelay times len.
            If len <= pageSize Then
                ReDim Valori(len)
                For indexX = 1 To len
                    Valori(indexX) = (array_byte(indexX - 1))
                Next
                MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, IndirizzoMassimoAttuale, Valori, 1, len)
                TimeModule.msPause(CShort(ByteUpdateDelay) * len)
            Else
                ' Page sizes 2, 4 and 8 send full pages and a shorter last one. For example, len
                ' 10 with page size 4 writes 4 bytes at +0, 4 at +4 and 2 at +8. The pause after
                ' each page uses pageSize even when the last page is shorter.
                Select Case pageSize
                    Case 2, 4, 8
                        Dim AccumuloAddress As Integer = 0
                        Dim NBytesCorrenteInvio As Integer
                        indexX = 0
                        While indexX < len
                            ' Valori is re-created for every page, so no byte from the previous
                            ' page is left in it.
                            ReDim Valori(pageSize)
                            NBytesCorrenteInvio = pageSize
                            If indexX + NBytesCorrenteInvio > len Then
                                NBytesCorrenteInvio = len - indexX
                            End If
                            For pageIndex As Integer = 1 To NBytesCorrenteInvio
                                indexX += 1
                                Valori(pageIndex) = (array_byte(indexX - 1))
                            Next

                            MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, CULng(IndirizzoMassimoAttuale + AccumuloAddress), Valori, 1, NBytesCorrenteInvio)
                            AccumuloAddress += NBytesCorrenteInvio
                            TimeModule.msPause(CShort(ByteUpdateDelay) * pageSize)
                        End While
                    ' Every other page size, such as 1, 3, 5, 6 or 7, writes one byte per call at
                    ' consecutive addresses, with one delay after each byte.
                    Case Else   'byte per byte
                        ReDim Valori(1)
                        For indexX = 1 To len
                            Valori(1) = (array_byte(indexX - 1))
                            MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_WriteCAN_ArrayBytes_Versioni(deviceKey, CULng(IndirizzoMassimoAttuale + (indexX - 1)), Valori, 1, 1)
                            TimeModule.msPause(CShort(ByteUpdateDelay))
                        Next

                End Select
            End If
            ' The retry window is measured with TickCount in milliseconds from this point, after
            ' one more settling pause.
            TimeModule.msPause(CShort(ByteUpdateDelay))
            TempoCercatiInizio2 = My.Computer.Clock.TickCount
            NTentativi = 0
            Dim readBack() As Byte
            Dim stato_verificato As Boolean
            ' Each pass reads len bytes and compares readBack(1 to len) with array_byte(0 to
            ' len-1). A short read or the first differing byte fails the pass. The loop runs at
            ' least once, exits on the first full match, and otherwise returns False once 500 ms
            ' have passed.
            Do
                NTentativi += 1
                returnvalue = True
                errore = False
                readBack = New Byte() {}

                If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_ReadCAN_versioni(True, deviceKey, ECUAddress, len, readBack, stato_verificato) = len Then
                    For indicex2 = 1 To len
                        If Not (readBack(indicex2) = array_byte(indicex2 - 1)) Then
                            returnvalue = False
                            Exit For
                        End If
                    Next
                Else
                    returnvalue = False
                End If
                If returnvalue = True Then Exit Do
            Loop While My.Computer.Clock.TickCount - TempoCercatiInizio2 < 500
            Return returnvalue
        End Function

        ''' <summary>
        ''' Asks for a new table name and writes it, padded to size bytes, into the header area at
        ''' address. Nothing is written when the prompt is cancelled or ends with an empty
        ''' name.
        ''' </summary>
        Public Sub SaveBufferToFile(ByVal deviceKey As String, ByVal nameX As String, ByVal address As ULong, ByVal size As Integer, ByVal ByteUpdateDelay As Integer)
            Dim textToWrite As String
            Dim cancelled As Boolean
            Dim timeStamp As String = ""
            Dim str02 As String = ""
            Dim indice As Integer
            Dim headerBytes() As Byte

            ' The passed name is the initial suggestion and is cut to size before the prompt is
            ' shown.
            str02 = nameX

            Dim writeFailed As Boolean
            Do
                If Len(str02) > size Then str02 = Left(str02, size)

                ' The prompt gets the range text " 1->size" and a set of allowed characters:
                ' letters, digits, space, "-" and "_". Its answer is trimmed before the check
                ' below.
                str02 = Trim(MainMenuStartup.ShowInputBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, 4, New String() {" 1->" & Trim(Str(size))}, str02, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", cancelled, False))
                ' And binds more tightly than Or. The loop ends on a valid Windows file name of 1
                ' to size characters, or whenever the prompt is cancelled.
                If FileModule.FilenameIsAValidWindowsFileName(str02) And Len(str02) > 0 And Len(str02) <= size Or cancelled = True Then
                    Exit Do
                End If
            Loop

            ' Both tests are needed: cancelling ends the loop above without a usable name.
            If Trim(str02) <> "" And cancelled = False Then
                Dim DateX As String
                DateX = StringModule.DataMeseGiornoAnno()

                Dim TimeX As String = Format(CDate(TimeString), "HH:mm")

                timeStamp = DateX & " " & TimeX
                If str02.Length > size Then str02.Substring(0, size)
                ' The date and time stamp is added only when the name leaves at least 17 free
                ' bytes. With size 32, a 15-character name is padded to 32 minus the stamp length
                ' and the stamp is appended, while a 16-character name is padded to 32 with no
                ' stamp.
                If size - 17 < str02.Length Then
                    textToWrite = str02.PadRight(size)
                    timeStamp = ""
                    TimeX = ""
                    DateX = ""
                Else
                    textToWrite = str02.PadRight(size - Len(timeStamp)) & timeStamp
                End If

                ' Write enable is switched on before the header write and switched off after it,
                ' including the byte-by-byte fallback.
                MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()

                ' ReDim with upper bound size gives size+1 elements. Only indexes 0 to size-1 are
                ' filled and only size bytes are written.
                ReDim headerBytes(size)
                For indice = 0 To size - 1
                    headerBytes(indice) = CByte(Asc(Mid(textToWrite, indice + 1, 1)))
                Next

                ' The whole header is tried first with page size 4. If that fails to verify, each
                ' byte is written again on its own through headerBytes(0) as a one-byte buffer,
                ' stopping at the first byte that fails with ShowWriteError.
                If WriteBytesVerified(deviceKey, address, headerBytes, size, 4, ByteUpdateDelay) = False Then
                    For indice = 1 To size
                        headerBytes(0) = CByte(Asc(Mid(textToWrite, indice, 1)))
                        If WriteBytesVerified(deviceKey, indice - 1 + address, headerBytes, 1, 1, ByteUpdateDelay) = False Then
                            ShowWriteError(deviceKey)
                            writeFailed = True
                            Exit For
                        End If
                    Next
                End If
                MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()

            End If

        End Sub

        ''' <summary>
        ''' Shows message 33 with the device key as its only parameter. The answer is not used.
        ''' </summary>
        Public Sub ShowWriteError(ByVal deviceKey As String)
            Dim parameters(0) As String
            parameters(0) = deviceKey
            Dim result As MsgBoxResult
            result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 33, parameters)
        End Sub

        ''' <summary>
        ''' Holds one calibration's edit data, type information and change list. The constructor
        ''' sets the changes to an empty array rather than Nothing. SetChanges stores the array
        ''' reference it is given, so later changes to that array show through GetChanges.
        ''' </summary>
        Public Class PendingWriteBatch
            Public EditData As EvneZa.PassaggioDatiEditazioneCalibrazione
            Public Info As CalibrationTypeInfo
            Private changes() As EvneZa.ModifiedByteInfo

            Public Sub New()
                Array.Resize(changes, 0)
            End Sub

            Public Sub SetChanges(ByVal e As EvneZa.ModifiedByteInfo())
                changes = e
            End Sub

            Public Function GetChanges() As EvneZa.ModifiedByteInfo()
                Return changes
            End Function
        End Class

        ''' <summary>
        ''' One entry of a session's undo history, made by RecordChange. ApplyUndoRedo reads each
        ''' change's offset, taken from CalibrationStartAddress, together with valueBefore for undo
        ''' or valueAfter for redo. The array reference is kept as given, not copied.
        ''' </summary>
        Public Class UndoStep
            Private changes() As EvneZa.ModifiedByteInfo

            Public Sub New(ByVal stepChanges As EvneZa.ModifiedByteInfo())
                changes = stepChanges
            End Sub

            Public Function GetChanges() As EvneZa.ModifiedByteInfo()
                Return changes
            End Function
        End Class

        ''' <summary>
        ''' State of one calibration being edited. EditData is the last event data copied in.
        ''' Modified is set by RecordChange and cleared by ResetSessionState. The undo list is
        ''' paired with a position. ClientGuids holds one GUID list for each client ID from 0 to 3.
        ''' </summary>
        Public Class CalibrationSession
            Friend EditData As EvneZa.PassaggioDatiEditazioneCalibrazione
            Friend Modified As Boolean
            ''' <summary>
            ''' Text last written into the Notes field by OpenInRtfEditor. It starts empty and is
            ''' compared with the edited text to decide whether the file is rewritten.
            ''' </summary>
            Friend LastNotes As String
            Friend UndoSteps As List(Of UndoStep)
            ''' <summary>
            ''' Number of undo steps currently applied, from 0 to UndoSteps.Count. Undo applies step
            ''' UndoPosition - 1 and redo applies step UndoPosition.
            ''' </summary>
            Friend UndoPosition As Integer
            Friend ClientGuids() As List(Of String)

            ''' <summary>
            ''' Only the lists of clients 2 and 3 are counted, so GUIDs of clients 0 and 1 never
            ''' keep a session alive. ReleaseEdit and ClearClientEdits remove a session when this
            ''' reaches 0, and RefreshMenu shows the value in brackets.
            ''' </summary>
            Public Function GetPendingCount() As Integer
                Return ClientGuids(2).Count + ClientGuids(3).Count
            End Function

            ''' <summary>
            ''' Runs only when no client 2 or 3 GUIDs remain. A modified session is first synced
            ''' with the device. The device data is then reloaded, and the common password for this
            ''' calibration index is reset to "". If the device XML cannot be read, the reset is
            ''' skipped.
            ''' </summary>
            Public Sub CleanupIfEmpty()
                If GetPendingCount() = 0 Then
                    If Modified Then
                        SyncWithDevice(My.Forms.MainMenuForm)
                    End If

                    Dim deviceFileName As String
                    ' The device file is the trimmed FullDeviceName plus ".XML". The path is
                    ' upper-cased and the multi-device ID from the file name is inserted into it.
                    ' SyncWithDevice, ApplyUndoRedo and SaveCalibration build the same name and
                    ' path.
                    deviceFileName = New String(EditData.FullDeviceName)
                    deviceFileName = deviceFileName.Trim & ".XML"

                    Dim deviceIndex As Integer = MainMenuStartup.SharedData.GetDevice_Index(deviceFileName)
                    Dim deviceKey As String = MainMenuStartup.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceFileName)
                    Dim devicePath As String
                    devicePath = MainMenuStartup.SharedData.GetDevice_PathAndCompleteName(deviceIndex).ToUpper
                    devicePath = MainMenuStartup.SharedData.InsertMultiDeviceId(devicePath, MainMenuStartup.SharedData.ExtractMultiDeviceID(deviceFileName))

                    Dim ContainerDataSet As DataSet = New DataSet
                    Dim fileFound As Boolean
                    Dim aretConv As Boolean
                    If MainMenuStartup.SharedData.MyReadXML_device_MACRO(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, ContainerDataSet, devicePath, fileFound, 0, False, False, 0, 0, True, aretConv, False, False) = False Then
                        Exit Sub
                    End If
                    TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.SharedData, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.ExtraFilePaths, False, False, False, False, ContainerDataSet, aretConv, deviceFileName, deviceKey)

                    MainMenuStartup.CalibrationEditor.SetCommonPassword(deviceKey, EditData.CalibrationIndex1based, "")

                End If
            End Sub

            ''' <summary>
            ''' Finishes an edit on the device. It loads the device data, starts the comm server and
            ''' takes the client lock, then offers to write a new table name into the header area.
            ''' Calibration type 3 is also offered a reset. The Finally block releases the lock even
            ''' if a dialog or a write throws.
            ''' </summary>
            Public Sub SyncWithDevice(ByVal ownerForm As Form)
                Dim fileFound, aretConv As Boolean
                Dim versionAddress As ULong
                Dim versionSize As Integer
                Dim deviceFileName As String
                deviceFileName = New String(EditData.FullDeviceName)
                deviceFileName = deviceFileName.Trim & ".XML"
                Dim deviceIndex As Integer = MainMenuStartup.SharedData.GetDevice_Index(deviceFileName)
                Dim deviceKey As String = MainMenuStartup.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceFileName)
                Dim devicePath As String
                devicePath = MainMenuStartup.SharedData.GetDevice_PathAndCompleteName(deviceIndex).ToUpper
                devicePath = MainMenuStartup.SharedData.InsertMultiDeviceId(devicePath, MainMenuStartup.SharedData.ExtractMultiDeviceID(deviceFileName))
                Dim ContainerDataSet As DataSet = New DataSet
                If MainMenuStartup.SharedData.MyReadXML_device_MACRO(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, ContainerDataSet, devicePath, fileFound, 0, False, False, 0, 0, True, aretConv, False, False) = False Then
                    Exit Sub
                End If
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.SharedData, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.ExtraFilePaths, False, False, False, False, ContainerDataSet, aretConv, deviceFileName, deviceKey)

                If MainMenuStartup.StartCommServer() = True Then
                    If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then
                        Try
                        Dim tableAddress As AddressS
                        tableAddress = New AddressS
                        tableAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, deviceKey, True, True)
                        If tableAddress.IsOK Then
                            GetBufferBounds(ContainerDataSet, deviceKey, versionAddress, versionSize)

                            Dim result As MsgBoxResult
                            Dim tmpres As Boolean
                            tmpres = False
                            ' Only calibration type 1 goes through the password check. Every other
                            ' type goes ahead unchecked.
                            Select Case EditData.CalibrationType
                                Case 1 'MAIN
                                    tmpres = ValidateCalibrationWrite(ContainerDataSet, deviceKey, EditData.CalibrationStartAddress, EditData.CalibrationIndex1based, EditData.CalibrationType)
                                Case Else
                                    tmpres = True
                            End Select

                            If tmpres Then

                                ' The name prompt appears only when GetBufferBounds found exactly
                                ' one header row. The current name is read from the device, split
                                ' with IsolaPartiNomeTabella, and its name part is shown as "
                                ' (name)" in message 41. On Yes, SaveBufferToFile prompts with
                                ' that name filled in.
                                If versionSize > 0 Then
                                    Dim tableName As String = ReadVersionString(deviceKey, versionAddress, versionSize)

                                    Dim namePart, sVY_Preso, sVY_Sent As String
                                    namePart = ""
                                    sVY_Preso = ""
                                    sVY_Sent = ""
                                    BriraLix.IsolaPartiNomeTabella(tableName, namePart, sVY_Preso, sVY_Sent)
                                    Dim strr As String
                                    strr = ""
                                    strr = ControlChars.CrLf & namePart

                                    Dim parameters(0) As String
                                    parameters(0) = " (" & namePart & ")"
                                    result = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo, 41, parameters)
                                    If result = MsgBoxResult.Yes Then
                                        SaveBufferToFile(deviceKey, namePart, versionAddress, versionSize, EditData.DD_ByteUpdateDelay)
                                    End If
                                End If

                                ' Type 3 also runs ResetEcuAddress, whatever the answer to the
                                ' name prompt was.
                                If EditData.CalibrationType = 3 Then
                                    ResetEcuAddress(My.Forms.MainMenuForm, ContainerDataSet, deviceKey)
                                End If
                            End If
                        End If
                        Finally
                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_UnLockForMe()
                        End Try
                    Else
                        'Blocco della risorsa non riuscito.
                        Dim noParams(-1) As String
                        ' When the client lock cannot be taken, message 79 is shown and no device
                        ' work is done.
                        MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 79, noParams)
                    End If
                    ' The server is stopped after any lock attempt, whether it succeeded or not.
                    MainMenuStartup.StopCommServer(True)
                End If

                ContainerDataSet.Dispose()
            End Sub

            ''' <summary>
            ''' Finds the checksum descriptor row: Type 10 with a CalibrationTypeID equal to the
            ''' trimmed descriptor. With exactly one row, the offset, length and subtype are copied
            ''' into descriptor and True is returned. With zero or several rows, descriptor is set
            ''' to Nothing through ByRef, which is why SaveCalibration tests it with IsNot Nothing.
            ''' </summary>
            Public Function LoadValueInfo(ByVal containerDataSet As DataSet, ByVal deviceKey As String, ByRef descriptor As OggettoDescrittoreClass) As Boolean
                Dim found As Boolean
                Dim descriptorText As String
                descriptorText = New String(EditData.Descriptor)
                descriptorText = descriptorText.Trim
                found = False
                Dim validatedColumn As Boolean = False
                ' The Validated=true condition is added only for ElfOriented devices whose
                ' CalibrationTypes table has a Validated column.
                If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                    If containerDataSet.Tables.Contains("CalibrationTypes") Then
                        If containerDataSet.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                            validatedColumn = True
                        End If
                    End If

                End If
                Dim filter As String
                ' The descriptor text is placed between single quotes inside a DataTable.Select
                ' filter expression.
                filter = "Type=10 AND CalibrationTypeID='" + descriptorText + "'"
                If validatedColumn = True Then
                    filter = filter + " And (Validated=true)"
                End If
                Dim rows() As DataRow
                rows = containerDataSet.Tables("CalibrationValues").Select(filter)
                If rows.Length = 1 Then
                    descriptor.byte_inizio.QByte = CInt(rows(0).Item("OffsetByte"))
                    descriptor.lunghezza_in_bytes.QByte = CInt(rows(0).Item("NByte"))
                    descriptor.SubType = CUShort(rows(0).Item("SubType"))
                    found = True
                Else
                    descriptor = Nothing
                End If
                Return found
            End Function

            ''' <summary>
            ''' Finds the header-name area: the single Type 50 row for this descriptor. The address
            ''' is CalibrationStartAddress plus OffsetByte, so &amp;H8000 plus &amp;H20 gives
            ''' &amp;H8020, and the size is NByte. With zero or several rows both results stay 0,
            ''' which callers read as having no header area.
            ''' </summary>
            Public Sub GetBufferBounds(ByVal containerDataSet As DataSet, ByVal deviceKey As String, ByRef address As ULong, ByRef size As Integer)
                address = 0
                size = 0
                Dim rows() As DataRow
                Dim validatedColumn As Boolean = False
                If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).ElfOriented Then
                    If containerDataSet.Tables.Contains("CalibrationTypes") Then
                        If containerDataSet.Tables("CalibrationTypes").Columns.Contains("Validated") Then
                            validatedColumn = True
                        End If
                    End If
                End If
                Dim descriptorText As String
                descriptorText = New String(EditData.Descriptor)
                descriptorText = descriptorText.Trim
                Dim filter As String
                filter = "(CalibrationTypeID='" + descriptorText + "') And (Type=" & CStr(50) & ")"
                If validatedColumn = True Then
                    filter = filter + " And (Validated=true)"
                End If
                rows = containerDataSet.Tables("CalibrationValues").Select(filter)
                If rows.Length = 1 Then
                    address = EditData.CalibrationStartAddress + CULng(rows(0).Item("OffsetByte"))
                    size = CInt(rows(0).Item("NByte"))
                End If
            End Sub

            ''' <summary>
            ''' Builds "DEVICE,type name,index". The device name is trimmed and upper-cased, so
            ''' names that differ only in case or padding give the same key. The key is the menu Tag
            ''' and the lookup key for clicks, so if sessions share a key the first one in Sessions
            ''' is used.
            ''' </summary>
            Public Function GetKey() As String
                Dim deviceName As String
                deviceName = New String(EditData.FullDeviceName)
                deviceName = deviceName.Trim.ToUpper
                Dim typeName As String = ECTCalibrationMethods.CalibrationTypeName(EditData.CalibrationType)
                Dim indexText As String = CStr(EditData.CalibrationIndex1based)
                Return deviceName & "," & typeName & "," & indexText
            End Function

            ''' <summary>
            ''' Undoes (True) or redoes (False) one step directly on the device. It reads the
            ''' current bytes of the span the step touches, replaces the changed bytes with their
            ''' old or new values, and writes the difference. It then moves the position, updates
            ''' the submenu and broadcasts. At either end of the history nothing is written.
            ''' </summary>
            Public Sub ApplyUndoRedo(ByVal undo As Boolean)
                Dim deviceFileName As String
                deviceFileName = New String(EditData.FullDeviceName)
                deviceFileName = deviceFileName.Trim & ".XML"
                Dim deviceIndex As Integer = MainMenuStartup.SharedData.GetDevice_Index(deviceFileName)
                Dim deviceKey As String = MainMenuStartup.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceFileName)
                Dim devicePath As String
                devicePath = MainMenuStartup.SharedData.GetDevice_PathAndCompleteName(deviceIndex).ToUpper
                devicePath = MainMenuStartup.SharedData.InsertMultiDeviceId(devicePath, MainMenuStartup.SharedData.ExtractMultiDeviceID(deviceFileName))
                Dim ContainerDataSet As DataSet = New DataSet
                Dim aretConv, fileFound As Boolean
                If MainMenuStartup.SharedData.MyReadXML_device_MACRO(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, ContainerDataSet, devicePath, fileFound, 0, False, False, 0, 0, True, aretConv, False, False) = False Then
                    Exit Sub
                End If
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.SharedData, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.ExtraFilePaths, False, False, False, False, ContainerDataSet, aretConv, deviceFileName, deviceKey)

                Dim tableAddress As AddressS
                Dim CalibrationStartAddress2 As UInteger
                Dim CalibrationEndAddress2 As UInteger
                Dim Boolvar As Boolean
                If MainMenuStartup.StartCommServer() = True Then
                    If MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_LockForMe() = 1 Then
                        tableAddress = New AddressS
                        tableAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, deviceKey, True, True)
                        If tableAddress.IsOK Then
                            ' The password check runs for every calibration type here, unlike in
                            ' SyncWithDevice.
                            If ValidateCalibrationWrite(ContainerDataSet, deviceKey, EditData.CalibrationStartAddress, EditData.CalibrationIndex1based, EditData.CalibrationType) Then
                                ' The span starts at the largest UInteger and ends at 0, so the
                                ' first change sets both. The loop then widens the span to the
                                ' lowest and highest absolute address touched. For example, a
                                ' start of &H4000 with offsets 5, 9 and 7 gives &H4005 to &H4009
                                ' and a buffer size of 5.
                                CalibrationStartAddress2 = &HFFFFFFFFUI
                                CalibrationEndAddress2 = 0UI

                                If undo Then
                                    If UndoPosition > 0 Then
                                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()
                                        Dim ModifiedByteInfos() As EvneZa.ModifiedByteInfo = UndoSteps(UndoPosition - 1).GetChanges()
                                        Dim MultipleByte As Boolean = False

                                        For changeIndex As Integer = 0 To ModifiedByteInfos.Length - 1
                                            Dim analizzare As EvneZa.ModifiedByteInfo = ModifiedByteInfos(changeIndex)

                                            If CalibrationStartAddress2 > CUInt(EditData.CalibrationStartAddress + analizzare.offset) Then CalibrationStartAddress2 = CUInt(EditData.CalibrationStartAddress + analizzare.offset)

                                            If CalibrationEndAddress2 < CUInt(EditData.CalibrationStartAddress + analizzare.offset) Then CalibrationEndAddress2 = CUInt(EditData.CalibrationStartAddress + analizzare.offset)

                                        Next
                                        Dim OldBytesBufferSize As Integer = CalibrationEndAddress2 - CalibrationStartAddress2 + 1
                                        ' The buffer has slots 0 to size because ReadMemoryBlock
                                        ' returns the bytes at indexes 1 to size.
                                        Dim OldBytesBuffer(0 To OldBytesBufferSize) As Byte

                                        If ReadMemoryBlock(deviceKey, CalibrationStartAddress2, OldBytesBufferSize, True, OldBytesBuffer) Then
                                            Dim TempArray_before() As Byte
                                            ReDim TempArray_before(0 To OldBytesBufferSize)
                                            ' A copy of the current device bytes is patched with
                                            ' each change's valueBefore at index 1 plus its
                                            ' distance from the span start. In the example, offset
                                            ' 9 lands at index 5. Bytes between changes keep their
                                            ' current device value.
                                            Array.Copy(OldBytesBuffer, 1, TempArray_before, 1, OldBytesBufferSize)

                                            For changeIndex As Integer = 0 To ModifiedByteInfos.Length - 1
                                                Dim Addz As Long = EditData.CalibrationStartAddress + ModifiedByteInfos(changeIndex).offset
                                                Dim AvvertenzaAddz As Integer = Addz - CalibrationStartAddress2

                                                If AvvertenzaAddz >= 0 And AvvertenzaAddz < TempArray_before.Length Then
                                                    TempArray_before(1 + AvvertenzaAddz) = ModifiedByteInfos(changeIndex).valueBefore
                                                End If
                                            Next
                                            Dim ECTDevCustomCalibration As CalibrationInfoType = New CalibrationInfoType With {.Devicename = deviceKey}
                                            ECTDevCustomCalibration.IndirizzoAssolutoInizioTabSelezionata.SetAddress(EditData.CalibrationStartAddress)

                                            ECTDevCustomCalibration.DD_ByteUpdateDelay = EditData.DD_ByteUpdateDelay
                                            ECTDevCustomCalibration.DD_PageSize = EditData.DD_PageSize
                                            Dim ContainerModifiedByteArray() As EvneZa.ModifiedByteInfo = New EvneZa.ModifiedByteInfo() {}
                                            Array.Resize(ContainerModifiedByteArray, 0)

                                            Dim DataContainer_Attuale As TalvaLor.ContenutoArray = New TalvaLor.ContenutoArray(0)
                                            Dim DataRow_Attuale_Preserve(0) As Byte

                                            ' The calibration editor is set up with the device
                                            ' key, the calibration start address, the byte delay,
                                            ' the page size and the device byte order.
                                            ' ScritturaDellePartiDiverse then gets the span's
                                            ' offset from the calibration start (5 in the
                                            ' example), its length, the patched bytes and the
                                            ' current bytes.
                                            MainMenuStartup.CalibrationEditor.InizializzaDati(0, ECTDevCustomCalibration, ContainerModifiedByteArray, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.SharedData, Nothing, Nothing, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MainMenuStartup.LanguageIndex, DataContainer_Attuale, DataRow_Attuale_Preserve, Boolvar, MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB, 0, 0, 0, 0, 0, 0, False, 0, Nothing)

                                            MainMenuStartup.CalibrationEditor.ScritturaDellePartiDiverse(CalibrationStartAddress2 - EditData.CalibrationStartAddress, OldBytesBufferSize, TempArray_before, OldBytesBuffer, 1)

                                            MainMenuStartup.CalibrationEditor.RecuperaDatiModificati(DataContainer_Attuale, DataRow_Attuale_Preserve, Boolvar, ContainerModifiedByteArray)

                                            ' MultipleByte stays False, so the position moves
                                            ' whenever the read succeeded. The broadcast carries
                                            ' the span as the changed area, client ID 1 and a
                                            ' fresh GUID, and RegisterEdit, ReleaseEdit and
                                            ' RecordChange ignore events with that ID.
                                            If MultipleByte = False Then
                                                UndoPosition -= 1
                                                UpdateMenuItems(Me)

                                                EditData.ChangedMemoryAreaStartAddress = CalibrationStartAddress2
                                                EditData.ChangedMemoryAreaSize = CalibrationEndAddress2 - CalibrationStartAddress2 + 1
                                                EditData.ECTModifierClientID = 1
                                                EditData.ECTObjectGUID = CType(Guid.NewGuid.ToString, Char())
                                                PowerAndWindowMessaging.PowerAndWindowHelper.BroadcastCalibrationDataExceptClient(Me)
                                            End If
                                        End If

                                        ' Write enable is turned off after the undo write,
                                        ' matching the SCO_EnWren call above. It is also turned
                                        ' off when the read failed.
                                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()
                                    End If
                                Else
                                    ' Redo mirrors the undo branch. It applies the step at
                                    ' UndoPosition with the valueAfter bytes and moves the
                                    ' position up by one.
                                    If UndoPosition < UndoSteps.Count Then
                                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_EnWren()
                                        Dim ModifiedByteInfos() As EvneZa.ModifiedByteInfo = UndoSteps(UndoPosition).GetChanges()

                                        Dim MultipleByte As Boolean = False

                                        For changeIndex As Integer = 0 To ModifiedByteInfos.Length - 1

                                            Dim analizzare As EvneZa.ModifiedByteInfo = ModifiedByteInfos(changeIndex)

                                            If CalibrationStartAddress2 > CUInt(EditData.CalibrationStartAddress + analizzare.offset) Then CalibrationStartAddress2 = CUInt(EditData.CalibrationStartAddress + analizzare.offset)

                                            If CalibrationEndAddress2 < CUInt(EditData.CalibrationStartAddress + analizzare.offset) Then CalibrationEndAddress2 = CUInt(EditData.CalibrationStartAddress + analizzare.offset)

                                        Next
                                        Dim OldBytesBufferSize As Integer = CalibrationEndAddress2 - CalibrationStartAddress2 + 1
                                        Dim OldBytesBuffer(0 To OldBytesBufferSize) As Byte

                                        If ReadMemoryBlock(deviceKey, CalibrationStartAddress2, OldBytesBufferSize, True, OldBytesBuffer) Then
                                            Dim TempArray_after() As Byte
                                            ReDim TempArray_after(0 To CalibrationEndAddress2 - CalibrationStartAddress2 + 1)
                                            Array.Copy(OldBytesBuffer, 1, TempArray_after, 1, OldBytesBufferSize)

                                            For changeIndex As Integer = 0 To ModifiedByteInfos.Length - 1
                                                Dim Addz As Long = EditData.CalibrationStartAddress + ModifiedByteInfos(changeIndex).offset
                                                Dim AvvertenzaAddz As Integer = Addz - CalibrationStartAddress2

                                                If AvvertenzaAddz >= 0 And AvvertenzaAddz < TempArray_after.Length Then
                                                    TempArray_after(1 + AvvertenzaAddz) = ModifiedByteInfos(changeIndex).valueAfter
                                                End If
                                            Next

                                            Dim ECTDevCustomCalibration As CalibrationInfoType = New CalibrationInfoType With {.Devicename = deviceKey}
                                            ECTDevCustomCalibration.IndirizzoAssolutoInizioTabSelezionata.SetAddress(EditData.CalibrationStartAddress)

                                            ECTDevCustomCalibration.DD_ByteUpdateDelay = EditData.DD_ByteUpdateDelay
                                            ECTDevCustomCalibration.DD_PageSize = EditData.DD_PageSize
                                            Dim ContainerModifiedByteArray() As EvneZa.ModifiedByteInfo = New EvneZa.ModifiedByteInfo() {}
                                            Array.Resize(ContainerModifiedByteArray, 0)

                                            Dim DataContainer_Attuale As TalvaLor.ContenutoArray = New TalvaLor.ContenutoArray(0)
                                            Dim DataRow_Attuale_Preserve(0) As Byte
                                            Dim BoolvarRedo As Boolean

                                            MainMenuStartup.CalibrationEditor.InizializzaDati(0, ECTDevCustomCalibration, ContainerModifiedByteArray, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.SharedData, Nothing, Nothing, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MainMenuStartup.LanguageIndex, DataContainer_Attuale, DataRow_Attuale_Preserve, BoolvarRedo, MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB, 0, 0, 0, 0, 0, 0, False, 0, Nothing)

                                            MainMenuStartup.CalibrationEditor.ScritturaDellePartiDiverse(CalibrationStartAddress2 - EditData.CalibrationStartAddress, OldBytesBufferSize, TempArray_after, OldBytesBuffer, 1)

                                            MainMenuStartup.CalibrationEditor.RecuperaDatiModificati(DataContainer_Attuale, DataRow_Attuale_Preserve, BoolvarRedo, ContainerModifiedByteArray)

                                            If MultipleByte = False Then
                                                UndoPosition += 1
                                                UpdateMenuItems(Me)

                                                EditData.ChangedMemoryAreaStartAddress = CalibrationStartAddress2
                                                EditData.ChangedMemoryAreaSize = CalibrationEndAddress2 - CalibrationStartAddress2 + 1
                                                EditData.ECTModifierClientID = 1
                                                EditData.ECTObjectGUID = CType(Guid.NewGuid.ToString, Char())
                                                PowerAndWindowMessaging.PowerAndWindowHelper.BroadcastCalibrationDataExceptClient(Me)

                                            End If
                                        End If
                                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_DisWren()
                                    End If
                                End If
                            Else
                                ' If the password check fails, only a debug line is written and
                                ' the lock is released below.
                                CommonModuleAC.SuperDebugPrint("non sbloccata")
                            End If
                        End If
                        MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_Client_UnLockForMe()
                    Else
                        'Blocco della risorsa non riuscito.
                        Dim noParams(-1) As String
                        ' When the client lock cannot be taken, message 79 is shown and no undo or
                        ' redo happens.
                        MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 79, noParams)
                    End If
                    MainMenuStartup.StopCommServer(True)
                End If

                ContainerDataSet.Dispose()
            End Sub

            ''' <summary>
            ''' Saves the calibration to a file. It reads the whole calibration from the device,
            ''' lets the user pick a path, and for S-record extensions settles the key level. It may
            ''' rewrite the header name, saves, checks the checksum and saves again if the user
            ''' agrees. For XML formats it then offers the notes editor.
            ''' </summary>
            Public Sub SaveCalibration()
                Dim aretConv, fileFound As Boolean
                Dim versionAddress As ULong
                Dim versionSize, checksumError As Integer
                Dim deviceName As String = New String(EditData.FullDeviceName)
                Dim deviceFileName As String = deviceName.Trim & ".XML"
                Dim deviceIndex As Integer = MainMenuStartup.SharedData.GetDevice_Index(deviceFileName)
                Dim deviceKey As String = MainMenuStartup.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(deviceFileName)
                Dim devicePath As String
                devicePath = MainMenuStartup.SharedData.GetDevice_PathAndCompleteName(deviceIndex).ToUpper
                devicePath = MainMenuStartup.SharedData.InsertMultiDeviceId(devicePath, MainMenuStartup.SharedData.ExtractMultiDeviceID(deviceFileName))
                Dim ContainerDataSet As DataSet = New DataSet
                If MainMenuStartup.SharedData.MyReadXML_device_MACRO(My.Forms.MainMenuForm, MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, ContainerDataSet, devicePath, fileFound, 0, False, False, 0, 0, True, aretConv, False, False) = False Then
                    Exit Sub
                End If
                TalvaLor.DeviceProperties.Get_MainDevice_Properties_ByDeviceName(MainMenuStartup.SharedData, MainMenuStartup.ServerNodes(0).ECTCommObj, MainMenuStartup.ExtraFilePaths, False, False, False, False, ContainerDataSet, aretConv, deviceFileName, deviceKey)

                If MainMenuStartup.StartCommServer() = True Then
                    Dim tableAddress As AddressS
                    tableAddress = New AddressS
                    tableAddress = MainMenuStartup.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(True, deviceKey, True, True)
                    If tableAddress.IsOK Then
                        GetBufferBounds(ContainerDataSet, deviceKey, versionAddress, versionSize)
                        If ValidateCalibrationWrite(ContainerDataSet, deviceKey, EditData.CalibrationStartAddress, EditData.CalibrationIndex1based, EditData.CalibrationType) Then

                            Dim BytesBuffer() As Byte
                            ReDim BytesBuffer(0 To -1)
                            ' TryReadBytes gives a zero-based copy of CalibrationSize bytes. The
                            ' header update, checksum functions and SalvaBuffer all work on this
                            ' same buffer.
                            If TryReadBytes(deviceKey, EditData.CalibrationStartAddress, EditData.CalibrationSize, BytesBuffer) Then
                                Dim tableName As String = ReadVersionString(deviceKey, versionAddress, versionSize)

                                Dim namePart, sVY_Preso, sVY_Sent As String
                                namePart = ""
                                sVY_Preso = ""
                                sVY_Sent = ""
                                BriraLix.IsolaPartiNomeTabella(tableName, namePart, sVY_Preso, sVY_Sent)

                                Dim defaultExtension As String
                                ' The default extension comes from the settings key
                                ' "DefaultSaveEXT" followed by the type number, for example
                                ' "DefaultSaveEXT3" for type 3.
                                defaultExtension = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "Editor", "DefaultSaveEXT" & CStr(EditData.CalibrationType).Trim, False)
                                Dim saveMessage As String = ""
                                Dim keyLevel As Integer = 0
                                Dim filePath As String
                                ' The name part read from the device is the suggested file name,
                                ' and versionSize caps the name length.
                                filePath = ChooseSaveFileName(namePart, EditData.CalibrationType, defaultExtension, versionSize)

                                If filePath <> "" Then
                                    Application.DoEvents()
                                    Dim Livello_chiave_criptaggio As Integer
                                    Dim Byte_LivelloChiave As Integer = 0
                                    Dim ParolaCriptata As Boolean = False
                                    Livello_chiave_criptaggio = -1
                                    Dim ext2 As String = UCase("." & FileModule.GetExtension(filePath))
                                    ' Only the S19, S28 and S37 extensions set a key level, at 0,
                                    ' 1 and 2. These record formats carry 16-, 24- and 32-bit
                                    ' addresses. Any other extension leaves the level at -1 and
                                    ' skips CustomAddressSpace.
                                    Select Case ext2
                                        Case ".S19"
                                            Livello_chiave_criptaggio = 0
                                        Case ".S28"
                                            Livello_chiave_criptaggio = 1
                                        Case ".S37"
                                            Livello_chiave_criptaggio = 2
                                    End Select
                                    If Livello_chiave_criptaggio >= 0 Then
                                        ' 2^16 is 65536 and 2^24 is 16777216, and both tests are
                                        ' strict. A start of &H20000 (131072) gives
                                        ' Byte_LivelloChiave 1, so a chosen .S19 is raised to
                                        ' level 1, while a start of exactly 65536 stays at 0.
                                        If EditData.CalibrationStartAddress > 2 ^ 16 Then Byte_LivelloChiave = 1
                                        If EditData.CalibrationStartAddress > 2 ^ 24 Then Byte_LivelloChiave = 2
                                        If Livello_chiave_criptaggio < Byte_LivelloChiave Then Livello_chiave_criptaggio = Byte_LivelloChiave
                                        keyLevel = DorroLio.EFIDbModule.CustomAddressSpace(Resources2.LanguageHelper.MainMenuData, MainMenuStartup.ProductName, Livello_chiave_criptaggio, Byte_LivelloChiave, ParolaCriptata)
                                        Application.DoEvents()
                                    End If
                                    ' When ParolaCriptata comes back True, the path is cleared and
                                    ' neither the save nor the notes editor runs.
                                    If ParolaCriptata = True Then
                                        filePath = ""
                                    Else
                                        Dim updateHeader As Boolean
                                        Dim binaryFormat As Boolean
                                        Dim mapRows() As DataRow
                                        Dim descriptor As OggettoDescrittoreClass
                                        Dim checksum() As Byte

                                        ' The header name is rewritten only when RetryCount is 1,
                                        ' the type is not 2, and a header area exists. If
                                        ' DelayCount is 1 the user is asked first with message 91,
                                        ' defaulting to No; otherwise the update happens without
                                        ' asking. The file's base name is passed along with the
                                        ' header size, the address and the buffer.
                                        If MainMenuStartup.RetryCount = 1 And Not (EditData.CalibrationType = 2) And versionSize > 0 Then
                                            updateHeader = True
                                            If MainMenuStartup.DelayCount = 1 Then
                                                Dim headerParameters(0) As String
                                                headerParameters(0) = ControlChars.CrLf & FileModule.GetFileWithoutExt(filePath)
                                                Dim headerAnswer As MsgBoxResult = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 91, headerParameters)
                                                updateHeader = (headerAnswer = MsgBoxResult.Yes)
                                            End If
                                            If updateHeader Then
                                                Dim headerPart1 As String = ""
                                                Dim headerPart2 As String = ""
                                                Dim headerPart3 As String = ""
                                                ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(FileModule.GetFileWithoutExt(filePath), versionSize, CInt(versionAddress), BytesBuffer, headerPart1, headerPart2, headerPart3)
                                            End If
                                        Else
                                            updateHeader = False
                                        End If

                                        binaryFormat = False
                                        ' binaryFormat comes from row CalibrationIndex1based - 1
                                        ' among the MemoryMap rows of this type, when that many
                                        ' rows exist. For example, index 2 needs 2 rows and reads
                                        ' mapRows(1); with fewer rows it stays False.
                                        mapRows = ContainerDataSet.Tables("MemoryMap").Select("CalibrationType = " & Trim(Str(EditData.CalibrationType)))
                                        If Not (mapRows.Length < EditData.CalibrationIndex1based) Then binaryFormat = CBool(mapRows(EditData.CalibrationIndex1based - 1).Item("Binary_Format"))

                                        saveMessage = ""

                                        ' SalvaBuffer gets keyLevel + 2. On failure, message 225
                                        ' shows saveMessage and the path is cleared. The checksum
                                        ' check below still runs afterwards.
                                        If TalvaLor.CalibrationModule.SalvaBuffer(EditData.CalibrationStartAddress, filePath, BytesBuffer, keyLevel + 2, binaryFormat, deviceFileName, New String(EditData.Descriptor).Trim, saveMessage) = False Then
                                            MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 225, New String() {saveMessage})
                                            filePath = ""
                                        Else
                                            MainMenuUtilities.MainMenuHelper.ShowSuccessToast(filePath)
                                        End If

                                        descriptor = New OggettoDescrittoreClass
                                        ' LoadValueInfo sets descriptor to Nothing when there is
                                        ' not exactly one descriptor row, which skips the whole
                                        ' checksum step.
                                        LoadValueInfo(ContainerDataSet, deviceKey, descriptor)
                                        ReDim checksum(0 To -1)
                                        If descriptor IsNot Nothing Then
                                            Dim checksumX As ECTCheckSumProvider.CheckSum = New ECTCheckSumProvider.CheckSum
                                            If checksumX.CalculateCheckSum(CType(descriptor.SubType, ECTCheckSumProvider.CheckSum.CheckSumTypeId), BytesBuffer, descriptor.byte_inizio.QByte, checksum, checksumError) Then

                                                Dim calculatedChecksum As Integer = 0
                                                ' A two-byte result is read low byte first before
                                                ' any reversal. For example, {&H34, &H12} gives &H34
                                                ' + &H12 * 256 = &H1234 = 4660. For any other length
                                                ' the value stays 0.
                                                If checksum.Length = 2 Then
                                                    calculatedChecksum = CInt(checksum(0) + checksum(1) * 256)
                                                End If
                                                ' For devices that are not LSBMSB, the bytes are
                                                ' reversed into stored order. The stored bytes read
                                                ' below are reversed back, so both numbers are built
                                                ' the same way before the comparison.
                                                If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB = False Then Array.Reverse(checksum)

                                                Dim checksumLetto1(UBound(checksum)) As Byte
                                                ECTCalibrationMethods.LeggiCheckSumBufferTabella(BytesBuffer, checksumLetto1, descriptor.lunghezza_in_bytes.QByte, descriptor.byte_inizio.QByte)

                                                If MainMenuStartup.ServerNodes(0).ECTCommObj.DevIDVAR(deviceKey).LSBMSB = False Then Array.Reverse(checksumLetto1)
                                                Dim storedChecksum As Integer = 0
                                                If checksumLetto1.Length = 2 Then
                                                    storedChecksum = CInt(checksumLetto1(0) + checksumLetto1(1) * 256)
                                                End If
                                                ' A mismatch asks with message 92, defaulting to No.
                                                ' On Yes, the computed checksum is written into the
                                                ' buffer and the file is saved again with the same
                                                ' parameters. With checksum lengths other than two,
                                                ' both values are 0 and no mismatch is reported.
                                                Dim checksumMismatch As Boolean = Not (calculatedChecksum = storedChecksum)
                                                If checksumMismatch Then
                                                    Dim parameters(0) As String
                                                    parameters(0) = ControlChars.CrLf & FileModule.GetFileWithoutExt(filePath)
                                                    Dim answer As MsgBoxResult = MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 92, parameters)
                                                    checksumMismatch = (answer = MsgBoxResult.Yes)
                                                End If
                                                If checksumMismatch Then

                                                    ECTCalibrationMethods.AggiornaCheckSumBufferTabella(BytesBuffer, checksum, descriptor.lunghezza_in_bytes.QByte, descriptor.byte_inizio.QByte)

                                                    saveMessage = ""

                                                    If TalvaLor.CalibrationModule.SalvaBuffer(EditData.CalibrationStartAddress, filePath, BytesBuffer, keyLevel + 2, binaryFormat, deviceFileName, New String(EditData.Descriptor).Trim, saveMessage) = False Then
                                                        MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.OkOnly, 225, New String() {saveMessage})
                                                        filePath = ""
                                                    Else
                                                        MainMenuUtilities.MainMenuHelper.ShowSuccessToast(filePath)
                                                    End If
                                                End If
                                            Else
                                                ' If the checksum cannot be computed, a critical
                                                ' message 95 shows checksumError.
                                                MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.Critical, 95, New String() {CStr(checksumError)})
                                            End If
                                        End If

                                        ' The notes editor is offered for whatever path is left.
                                        ' An empty path or a non-XML extension makes it return at
                                        ' once.
                                        OpenInRtfEditor(filePath)
                                    End If
                                Else
                                    Application.DoEvents()
                                End If
                            End If
                        End If
                    End If
                    MainMenuStartup.StopCommServer(True)
                End If
                ContainerDataSet.Dispose()
            End Sub

            ''' <summary>
            ''' Lets the user edit the Notes field of a saved XML calibration file in an external
            ''' RTF editor. The extension test is case-sensitive, so only upper-case TABX, ECFX and
            ''' LRNX continue. The editor executable must exist in the installation's Bin folder,
            ''' and the user must confirm with message 230.
            ''' </summary>
            Public Sub OpenInRtfEditor(ByVal choice2 As String)
                Dim ext2 As String = IO.Path.GetExtension(choice2)
                Select Case ext2
                    Case ".TABX", ".ECFX", ".LRNX"
                    Case Else
                        Exit Sub
                End Select
                If IO.File.Exists(EvneZa.GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe") = False Then
                    Exit Sub
                End If
                If MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 230, Nothing) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If

                Dim ContainerDataSet As New DataSet
                ' The whole file is loaded, schema included, so it can be written back complete
                ' with only Notes changed.
                ContainerDataSet.ReadXml(choice2)

                Dim XMLCalibrazione As DataTable = ContainerDataSet.Tables("CDFA")
                Dim tempFileName As String = ""   'generazione nome temporaneo
                Try
                    ' GetTempFileName creates an empty file, which is renamed to the .RTF
                    ' extension. If the rename fails, tempFileName keeps the original temp name
                    ' and that file is used instead.
                    tempFileName = IO.Path.GetTempFileName
                    IO.File.Move(tempFileName, IO.Path.GetDirectoryName(tempFileName) & "\" & IO.Path.GetFileNameWithoutExtension(tempFileName) & ".RTF")
                    tempFileName = IO.Path.GetDirectoryName(tempFileName) & "\" & IO.Path.GetFileNameWithoutExtension(tempFileName) & ".RTF"
                Catch ex As Exception
                End Try

                If tempFileName <> "" Then
                    Try
                        ' LastNotes is written to the temp file, and the editor is started with
                        ' /SLAVEMODE and /HIDDENNAME on it. The file is then read back and
                        ' deleted. Any exception here, such as a missing CDFA row, is ignored and
                        ' the file is left as it was.
                        IO.File.WriteAllText(tempFileName, LastNotes)
                        ProcessAndWindowModule.ExecProcess(EvneZa.GET_Directory_Installation_ECT("") & "\Bin\MelvaFen.exe", " /SLAVEMODE /HIDDENNAME """ & tempFileName & """", True)
                        Dim aa As String = IO.File.ReadAllText(tempFileName)

                        IO.File.Delete(tempFileName)
                        ' Only changed text is stored: Notes in the first CDFA row gets the Base64
                        ' of its UTF-8 bytes. The dataset is then rewritten indented and with its
                        ' schema, and LastNotes is updated so the next comparison starts from it.
                        If aa <> LastNotes Then

                            Dim columnX As DataRow = XMLCalibrazione.Rows(0)
                            columnX("Notes") = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(aa))

                            Dim xmlwriter As System.Xml.XmlTextWriter = New System.Xml.XmlTextWriter(choice2, System.Text.Encoding.UTF8) With {.Formatting = System.Xml.Formatting.Indented}
                            xmlwriter.WriteStartDocument(True)
                            ContainerDataSet.WriteXml(xmlwriter, XmlWriteMode.WriteSchema)
                            xmlwriter.Flush()
                            xmlwriter.Close()

                            LastNotes = aa

                        End If
                    Catch ex As Exception
                    End Try
                End If
                ContainerDataSet.Dispose()
            End Sub

            ''' <summary>
            ''' Shows the save dialog until the user gives an acceptable name or cancels. It returns
            ''' the chosen path, or "" on cancel or on declining to overwrite. The last directory is
            ''' stored in the Editor settings only after a path is accepted.
            ''' </summary>
            Public Function ChooseSaveFileName(ByVal fileName As String, ByVal calibrationType As Integer, ByVal defaultExtension As String, ByVal maxLength As Integer) As String
                Dim PercorsoScelto As String = ""

                Dim OffsetMassimo As Integer = maxLength
                ' Type 2, or a session with no header area, gets no suggested name and no length
                ' limit. Otherwise the suggestion is padded or cut to maxLength and trimmed, so
                ' maxLength 8 turns "CALIBRATION1" into "CALIBRAT".
                If (EditData.CalibrationType = 2 Or maxLength = 0) Then
                    fileName = ""
                Else
                    fileName = Trim(Left(fileName & Space(OffsetMassimo), OffsetMassimo))
                End If

                Dim chosenName As String
                Dim lastDirectory As String
                Dim fileFilter As String
                Dim EstensioniRichieste As String
                lastDirectory = MainMenuStartup.SharedData.Carica_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "Editor", "Path", False)

                PercorsoScelto = fileName
                fileFilter = ""
                Select Case EditData.CalibrationType
                    Case 1
                        fileFilter = "Main calibration file (*.TAB)|*.TAB"
                        If XmlFormatsEnabled Then fileFilter &= "|XML Main calibration file (*.TABX)|*.TABX"
                    Case 2
                        fileFilter = "Learn calibration file (*.LRN)|*.LRN"
                        If XmlFormatsEnabled Then fileFilter &= "|XML Learn calibration file (*.LRNX)|*.LRNX"
                    Case 3
                        fileFilter = "Setup calibration file (*.ECF)|*.ECF"
                        If XmlFormatsEnabled Then fileFilter &= "|XML Setup calibration file (*.ECFX)|*.ECFX"
                End Select
                fileFilter &= ECTConst.filtroAltreCalibrazioniBin
                fileFilter &= ECTConst.filtroAltreCalibrazioniSxx_Save1
                ' If the stored default is not in the filter, it falls back to .TABX for type 1,
                ' .ECFX for type 3 and .TAB otherwise. An empty stored default counts as
                ' contained, since String.Contains("") is True, and is kept.
                If Not fileFilter.Contains(defaultExtension) Then
                    defaultExtension = ".TAB"
                    Select Case EditData.CalibrationType
                        Case 1
                            defaultExtension = ".TABX"
                        Case 3
                            defaultExtension = ".ECFX"
                    End Select
                End If

                EstensioniRichieste = ""
                ' When a length limit applies, the dialog title gets " (1->N)".
                If (EditData.CalibrationType = 2 Or maxLength = 0) Then
                    EstensioniRichieste = Resources2.LanguageHelper.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE")
                Else
                    EstensioniRichieste = Resources2.LanguageHelper.GetText("SAVE_CALIBRATION_TITLE", "STANDARD_SAVE") & " (1->" & Trim(Str(OffsetMassimo)) & ")"
                End If
                ' A name of the wrong length, an invalid Windows file name, or one that
                ' caratteri_proibiti flags against the allowed set reopens the dialog. An existing
                ' file needs confirmation with message 25, defaulting to No, and declining returns
                ' "".
                Do
                    If DialogModule.SalvaFile(My.Forms.MainMenuForm, PercorsoScelto, EstensioniRichieste, fileName, Replace(defaultExtension, ".", ""), fileFilter, lastDirectory, False) = False Then Return ""
                    chosenName = FileModule.GetFileWithoutExt(PercorsoScelto)
                    lastDirectory = IO.Path.GetDirectoryName(PercorsoScelto)
                    Dim nameLengthOk As Boolean
                    If EditData.CalibrationType = 2 Or maxLength = 0 Then
                        nameLengthOk = Len(chosenName) > 0
                    Else
                        nameLengthOk = Len(chosenName) > 0 And Len(chosenName) <= OffsetMassimo
                    End If
                    If nameLengthOk Then
                        If FileModule.FilenameIsAValidWindowsFileName(chosenName) And Not StringModule.caratteri_proibiti(chosenName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then
                            If IO.File.Exists(PercorsoScelto) Then
                                If MainMenuStartup.ShowMessageBox(My.Forms.MainMenuForm, Resources2.LanguageHelper.MainMenuData, Resources2.LanguageHelper.CommonMenuData, MainMenuStartup.ProductName, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 25, New String() {PercorsoScelto}) <> MsgBoxResult.Yes Then
                                    Return ""
                                End If
                            End If
                            Exit Do
                        End If
                    End If
                Loop

                'Salvataggio setting
                MainMenuStartup.SharedData.Salva_Settaggi(MainMenuStartup.RemoteDeviceManager, MainMenuStartup.DeviceAlterMode, MainMenuStartup.CurrentProfileName, "Editor", "Path", lastDirectory, False, False)
                Return PercorsoScelto
            End Function

            ''' <summary>
            ''' The four lists cover client IDs 0 to 3, which the event handlers use directly as
            ''' ClientGuids indexes.
            ''' </summary>
            Public Sub New()
                ReDim ClientGuids(3)
                For index As Integer = 0 To ClientGuids.Length - 1
                    ClientGuids(index) = New List(Of String)
                Next
                UndoSteps = New List(Of UndoStep)
                UndoPosition = 0
                Modified = False
                LastNotes = ""
            End Sub

        End Class

    End Module
End Namespace
