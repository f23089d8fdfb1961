' Manages the controls and windows of the calibration display, with all state keyed by one window
' index. That index selects a window's control dictionary in ControlCache and its entries in the
' parallel FormStates, ChildForms, ScreenContents and ItemControllers arrays. CreateWindowForm
' builds a window either as its own form or as a tab on a dock bar, and wires dock tab events to
' the handlers below. UpdateCommunicationEnabled sets each control's communication flag, and
' RefreshWindowControls reads that flag to register controls with the window's controller and
' status bar. SortWindowComponents rebuilds a window's dictionary so that controls with the same
' description sit together.
Imports AppContext
Imports CalibrationData
Imports CalibrationMessaging
Imports TalvaLor
Imports MelriZa
Imports CalneZa
Imports MainWindow
Imports DisplayEditor
Imports MelriZaCommon

Namespace App.DeviceStatus
Partial Module CalibrationTools

    ''' <summary>
    ''' Rebuilds the window's control dictionary grouped by description: each pass takes the first
    ''' unsorted control's description and moves every unsorted control with that description, so
    ''' A("x"), B("y"), C("x") are added as A, C, B. The new dictionary holds clones keyed by ID, so
    ''' IDs must be unique within the window or Add throws.
    ''' </summary>
    Public Sub SortWindowComponents(ByVal fin As Short)
        Dim finestra As Short
        Dim n_obj As Integer
        Dim descrizione As String
        Dim objctrlwin As CtrlWinClass
        Dim nuovoobjctrlwin As CtrlWinClass
        Dim oggettiordinati As New Dictionary(Of Integer, CtrlWinClass)
        Dim chiave As String
        Dim numogginfinestra As Integer
        Dim finito As Boolean

        oggettiordinati.Clear()
        finestra = fin
        ' The recorded object count, not the cache size, decides when sorting stops.
        numogginfinestra = FormStates(finestra).QuantitaOggettiFinestra
        n_obj = 0

        ' With no recorded objects the cache is left as it is.
        If numogginfinestra = 0 Then Exit Sub
        ' Clears the flags left by any earlier sort so that every control is considered again.
        If ControlCache.ContainsKey(finestra) Then
            For Each objctrlwin In ControlCache(finestra).Values
                objctrlwin.sorted = False
            Next
        End If
        finito = False

        Do
            ' finito is reused as "an unsorted control was found"; staying False means every
            ' control is placed and the loop ends.
            finito = False
            descrizione = ""
            If ControlCache.ContainsKey(finestra) Then
                For Each objctrlwin In ControlCache(finestra).Values
                    If objctrlwin.sorted = False Then
                        ' Descriptions are compared trimmed and upper-cased, so differences in
                        ' case or outer spaces do not split a group.
                        descrizione = Trim(UCase(objctrlwin.DbMisCompleto_get))
                        finito = True
                        Exit For
                    End If
                Next
            End If
            If Not finito Then Exit Do

            If ControlCache.ContainsKey(finestra) Then
                For Each objctrlwin In ControlCache(finestra).Values
                    If objctrlwin.sorted = False Then
                        If descrizione = Trim(UCase(objctrlwin.DbMisCompleto_get)) Then
                            n_obj = n_obj + 1
                            nuovoobjctrlwin = New CtrlWinClass
                            nuovoobjctrlwin = objctrlwin.Clone
                            ' Each copy gets a new collection key from the window index and its
                            ' ID.
                            chiave = BuildTimestampedId(finestra, nuovoobjctrlwin.ID)
                            nuovoobjctrlwin.MyKeyInCollection = chiave
                            oggettiordinati.Add(nuovoobjctrlwin.ID, nuovoobjctrlwin)
                            objctrlwin.sorted = True
                        End If
                    End If
                Next
            End If
            ' Ends once as many copies as the recorded count exist, so any controls beyond that
            ' count are not carried into the new dictionary.
            If n_obj >= numogginfinestra Then Exit Do
        Loop

        ' The old dictionary is replaced, not merged, so only the clones remain cached for this
        ' window.
        ControlCache(finestra).Clear()
        ControlCache.Remove(finestra)
        ControlCache.Add(finestra, oggettiordinati)

    End Sub

    Public Sub RequestCalibrationIfConfigured(ByVal ctrl As CtrlWinClass)

        ' Sends the control's calibration data only when its GUID characters are not blank after
        ' trimming.
        If New String(ctrl.CalibrazionePassaggio.ECTObjectGUID).Trim <> "" Then CalibrationNotifier.SendCalibrationDataToMainMenu(ctrl.CalibrazionePassaggio, 1100, Nothing)

    End Sub

    ''' <summary>
    ''' Drops a control from its window's cached dictionary by ID; a missing ID leaves the
    ''' dictionary unchanged.
    ''' </summary>
    Public Sub RemoveComponentFromWindow(ByVal ctrl As CtrlWinClass)
        Dim ListCtrlFromWindow As New Dictionary(Of Integer, CtrlWinClass)
        Dim Finestra As Integer

        Finestra = ctrl.windowindex
        ControlCache.TryGetValue(Finestra, ListCtrlFromWindow)
        ListCtrlFromWindow.Remove(ctrl.ID)
        ControlCache(Finestra) = ListCtrlFromWindow
        ' Once the window has no controls left, its base calibration info is reset to a new empty
        ' value.
        If ListCtrlFromWindow.Count = 0 Then FormStates(Finestra).Base = New CalibrationInfoType

    End Sub

    ''' <summary>
    ''' Returns False and does nothing for a negative index; otherwise builds window indice and
    ''' returns True.
    ''' </summary>
    Public Function CreateWindowForm(ByVal indice As Short, ByVal x As Integer, ByVal y As Integer, ByVal lungh As Integer, ByVal altezz As Integer, ByVal icona As Icon, ByVal barradima As String, ByVal barraditool As String, ByVal testoformattivo As String, ByVal maxBoxAttivato As Boolean, ByVal visibleParent As Boolean) As Boolean

        If indice >= 0 Then
            AppContext.AppContext.MainForm.DisplayList.Invalidate()
            ' The three arrays are grown together so that indice is valid in each; a smaller index
            ' reuses the existing slots.
            If ChildForms Is Nothing Then
                ReDim Preserve ScreenContents(indice)
                ReDim Preserve ChildForms(indice)
                ReDim Preserve ItemControllers(indice)
            Else
                If indice >= ChildForms.Length Then
                    ReDim Preserve ScreenContents(indice)
                    ReDim Preserve ChildForms(indice)
                    ReDim Preserve ItemControllers(indice)
                End If
            End If

            ' And binds tighter than Or, so this reads (DockedTabsMode = 0 And barradima <> "") Or
            ' Not visibleParent. A window without a visible parent always becomes a separate form,
            ' and a docked tab is built only when the whole test is false.
            If DockedTabsMode = 0 And barradima <> "" Or Not visibleParent Then

                ' The native and metro branches set the same properties; only the form class
                ' differs.
                If Not ActiveWindowProvider.IsMetroStyle Then
                    ChildForms(indice) = New ChildForm_NATIVE(indice)
                    CType(ChildForms(indice), ChildForm_NATIVE).MaximizeBox = maxBoxAttivato
                    CType(ChildForms(indice), ChildForm_NATIVE).Visible = False
                    CType(ChildForms(indice), ChildForm_NATIVE).Text = NormalizeDevicePath(testoformattivo)
                    ' A window with a visible parent becomes an MDI child; otherwise it is a
                    ' top-level form in the taskbar with maximize always on, whatever
                    ' maxBoxAttivato says.
                    If visibleParent Then
                        CType(ChildForms(indice), ChildForm_NATIVE).MdiParent = frmMDI
                    Else
                        CType(ChildForms(indice), ChildForm_NATIVE).ShowInTaskbar = True
                        CType(ChildForms(indice), ChildForm_NATIVE).MinimizeBox = False
                        CType(ChildForms(indice), ChildForm_NATIVE).MaximizeBox = True
                    End If


                    CType(ChildForms(indice), ChildForm_NATIVE).Left = x
                    CType(ChildForms(indice), ChildForm_NATIVE).Top = y
                    CType(ChildForms(indice), ChildForm_NATIVE).Width = lungh
                    CType(ChildForms(indice), ChildForm_NATIVE).Height = altezz
                    ItemControllers(indice) = New DisplayEditor.DisplayController(CType(ChildForms(indice), ChildForm_NATIVE), CType(ChildForms(indice), ChildForm_NATIVE).MainContainer, indice) With {.IsFlagged = False}
                Else
                    ChildForms(indice) = New ChildForm_METRO(indice)
                    CType(ChildForms(indice), ChildForm_METRO).MaximizeBox = maxBoxAttivato

                    CType(ChildForms(indice), ChildForm_METRO).Visible = False
                    CType(ChildForms(indice), ChildForm_METRO).Text = NormalizeDevicePath(testoformattivo)
                    If visibleParent Then
                        CType(ChildForms(indice), ChildForm_METRO).MdiParent = frmMDI
                    Else
                        CType(ChildForms(indice), ChildForm_METRO).ShowInTaskbar = True
                        CType(ChildForms(indice), ChildForm_METRO).MinimizeBox = False
                        CType(ChildForms(indice), ChildForm_METRO).MaximizeBox = True
                    End If

                    CType(ChildForms(indice), ChildForm_METRO).Left = x
                    CType(ChildForms(indice), ChildForm_METRO).Top = y
                    CType(ChildForms(indice), ChildForm_METRO).Width = lungh
                    CType(ChildForms(indice), ChildForm_METRO).Height = altezz
                    ItemControllers(indice) = New DisplayEditor.DisplayController(CType(ChildForms(indice), ChildForm_METRO), CType(ChildForms(indice), ChildForm_METRO).MainContainer, indice) With {.IsFlagged = False}
                End If


                ItemControllers(indice).WindowIcon = icona
                ' A separate form with no visible parent gets its page key from EnsureHiddenTab
                ' instead of the given tab name.
                If Not visibleParent Then barradima = MainWindowModule.EnsureHiddenTab()
                ItemControllers(indice).PageKey = barradima
            Else
                ' Docked windows are hosted in a ScreenContent, and their position and size go
                ' through the controller's SetChild methods, not a form.
                ScreenContents(indice) = New ScreenContent(indice) With {.Visible = False, .Text = NormalizeDevicePath(testoformattivo)}
                Dim nuovaFinestra As New DisplayEditor.DisplayController(ScreenContents(indice), ScreenContents(indice), indice)
                nuovaFinestra.SetChildLeft(x)
                nuovaFinestra.SetChildTop(y)
                nuovaFinestra.SetChildWidth(lungh)
                nuovaFinestra.SetChildHeight(altezz)
                nuovaFinestra.WindowIcon = icona
                nuovaFinestra.PageKey = barradima
                ' Each docked controller gets a fresh GUID as its title.
                nuovaFinestra.Title = CType(System.Guid.NewGuid.ToString, Char())
                ItemControllers(indice) = nuovaFinestra

                Dim ucontroltabcontainer As UserControlTabContainer
                ' With no tab name, the window goes to the fixed area and is flagged. This sets it apart
                ' from windows placed on a named page.
                If barradima <> "" Then
                    ucontroltabcontainer = FindPageByKey(barradima)
                    ItemControllers(indice).IsFlagged = False
                Else
                    ucontroltabcontainer = FixedScreensContainer
                    ItemControllers(indice).IsFlagged = True
                End If

                Dim mybar As DevComponents.DotNetBar.Bar = Nothing
                ' Uses the named tool bar when one is given and found; otherwise falls back to the
                ' container's first document bar.
                If barraditool <> "" Then mybar = ucontroltabcontainer.GetBarByName(barraditool)
                If mybar Is Nothing Then
                    mybar = ucontroltabcontainer.GetFirstDocumentBar
                End If

                Dim presenceindex As Integer

                Dim itemContainer1 As New DevComponents.DotNetBar.DockContainerItem()
                itemContainer1.Text = NormalizeDevicePath(testoformattivo)
                ' The hosted control is what OnDockTabChanged and OnDockTabClosing later cast back
                ' to ScreenContent to find the window index.
                itemContainer1.Control = ScreenContents(indice)
                presenceindex = mybar.Items.Add(itemContainer1)

                ' A hidden bar is shown and laid out again so that the new tab appears at once.
                If mybar.Visible = False Then
                    mybar.Visible = True
                    mybar.RecalcLayout()
                    mybar.Refresh()
                End If

                ' The bar font follows the current zoom factor each time a window is added.
                mybar.Font = New System.Drawing.Font(mybar.Font.FontFamily, GetCustomFontSize(ZoomFactor))

                ' Several windows can share one bar, so removing the handler before adding it
                ' keeps one subscription per bar.
                RemoveHandler mybar.DockTabChange, AddressOf OnDockTabChanged
                AddHandler mybar.DockTabChange, AddressOf OnDockTabChanged


                AddHandler ItemControllers(indice).StateChanged, AddressOf CloseFirstDockTab
            End If
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Refreshes the layout of the window whose tab has become visible; any exception, such as a
    ''' tab hosting something other than a ScreenContent, is logged and ignored.
    ''' </summary>
    Public Sub OnDockTabChanged(sender As System.Object, e As DevComponents.DotNetBar.DockTabChangeEventArgs)
        Try
            Dim changedItem As DevComponents.DotNetBar.DockContainerItem = CType(e.NewTab, DevComponents.DotNetBar.DockContainerItem)

            If changedItem.Control IsNot Nothing Then
                If changedItem.Visible Then
                    Dim finestraindex As Integer = CType(changedItem.Control, ScreenContent).GetwindowIndex
                    ItemControllers(finestraindex).RefreshLayoutForMode(True)
                End If
            End If
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Closes the tab at position 0 of the given bar, whichever window it belongs to, so the bar
    ''' must hold at least one item.
    ''' </summary>
    Public Sub CloseFirstDockTab(ByVal b As DevComponents.DotNetBar.Bar)

        b.CloseDockTab(CType(b.Items(0), DevComponents.DotNetBar.DockContainerItem))

    End Sub

    ''' <summary>
    ''' Routes a dock tab close through the window controller's form closing logic, so that the
    ''' controller can veto it.
    ''' </summary>
    Public Sub OnDockTabClosing(ByVal sender As System.Object, ByVal e As DevComponents.DotNetBar.DockTabClosingEventArgs)

        Dim finestraindex As Integer = CType(e.DockContainerItem.Control, ScreenContent).GetwindowIndex
        Dim ev As New FormClosingEventArgs(CloseReason.UserClosing, False)
        ItemControllers(finestraindex).OnFormClosing(sender, ev)
        ' Setting Cancel on the closing args makes the dock bar keep the tab open.
        e.Cancel = ev.Cancel

    End Sub

    ''' <summary>
    ''' Builds the status bar first, then links each control that can communicate and be updated to
    ''' an entry in the controller, making entries as needed.
    ''' </summary>
    Public Sub RefreshWindowControls(ByVal window As Integer)
        Dim ctrl As CtrlWinClass
        Dim indice As Integer

        ItemControllers(window).BuildStatusBar()
        If ControlCache.ContainsKey(window) Then
            For Each ctrl In ControlCache(window).Values
                If ctrl.AbilitatoAllaComunicazione Then
                    If ctrl.CtrlAggiornabile Then
                        indice = ItemControllers(window).getIndexObj(ctrl)
                        ' An index of -1 means the controller has no entry yet, so one is made
                        ' from the base name and that variable's CAN answer ID on the first
                        ' device.
                        If indice = -1 Then
                            indice = ItemControllers(window).AddControlEntry(ctrl.DbMisBasePuro_get, Devices(0).ECTCommObj.DevIDVAR(ctrl.DbMisBasePuro_get).AnswerBaseCANId_Application)
                            CType(ItemControllers(window).ContentPanel.Controls("info"), StatusStrip).Items.Add("-")
                            Dim ix As Integer = CType(ItemControllers(window).ContentPanel.Controls("info"), StatusStrip).Items.Count - 1
                            ' Str puts a leading space before non-negative numbers, so Trim makes
                            ' index 3 the name "3".
                            CType(ItemControllers(window).ContentPanel.Controls("info"), StatusStrip).Items.Item(ix).Name = Trim(Str(indice))
                            ' The tag keeps the base name so that the status item can be traced
                            ' back to its variable.
                            CType(ItemControllers(window).ContentPanel.Controls("info"), StatusStrip).Items.Item(ix).Tag = ctrl.DbMisBasePuro_get
                            ItemControllers(window).ShowMessageByIndex(indice, Trim(Str(indice)))
                            AddHandler CType(ItemControllers(window).ContentPanel.Controls("info"), StatusStrip).Items.Item(ix).Click, AddressOf ItemControllers(window).OnStatusLabelClick
                        End If
                        ' The controller index is stored on the control, and its address and size
                        ' are worked out again from the first device's data.
                        ctrl.CommIdListIndex = indice
                        ctrl.VarAddressAndSize.RicalcolaIndirizzoASize(Devices(0).ECTCommObj, ctrl.DbMisBasePuro_get, IsGridVisible)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets the flag that RefreshWindowControls checks: controls of type 1 or with ID 0 are kept
    ''' out of communication, and every other cached control is let in.
    ''' </summary>
    Public Sub UpdateCommunicationEnabled(ByVal window As Integer)
        Dim ctrl As CtrlWinClass

        If ControlCache.ContainsKey(window) Then
            For Each ctrl In ControlCache(window).Values
                If ctrl.tipo = 1 Or ctrl.ID = 0 Then
                    ctrl.AbilitatoAllaComunicazione = False
                Else
                    ctrl.AbilitatoAllaComunicazione = True
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' True only when base name, address and size (by Equals) and complete name all match; VB's And
    ''' evaluates all three tests.
    ''' </summary>
    Public Function CompletaConfrontoTraCtrl(ByVal oggdb As CtrlWinClass, ByVal oggsdb As CtrlWinClass) As Boolean
        Dim valrit As Boolean = False

        If oggdb.DbMisBasePuro_get = oggsdb.DbMisBasePuro_get And oggdb.VarAddressAndSize.Equals(oggsdb.VarAddressAndSize) And oggdb.DbMisCompleto_get = oggsdb.DbMisCompleto_get Then
            valrit = True
        End If

        Return valrit

    End Function

    ''' <summary>
    ''' Searches the window's controls one by one and returns the first with the given ID, setting
    ''' esito to True.
    ''' </summary>
    Public Function FindControlById(ByVal window As Integer, ByVal IDinput As Integer, ByRef esito As Boolean) As CtrlWinClass
        Dim id As Integer
        id = IDinput
        esito = False
        If ControlCache.ContainsKey(window) Then
            For Each locCtrl As CtrlWinClass In ControlCache(window).Values
                If locCtrl.ID = id Then
                    esito = True
                    Return locCtrl
                End If
            Next
        End If

        ' On a miss the result is a new blank control that is not in the cache, so callers must
        ' check esito instead of testing for Nothing.
        Return New CtrlWinClass

    End Function

    ''' <summary>
    ''' Refreshes the controller of each loaded window that holds objects; ItemControllers must have
    ''' an entry at every such FormStates index.
    ''' </summary>
    Public Sub RefreshLoadedWindows()

        For z As Integer = 0 To UBound(FormStates)
            If FormStates(z).Loaded Then
                If FormStates(z).QuantitaOggettiFinestra > 0 Then
                    ItemControllers(z).RefreshControls()
                End If
            End If
        Next

    End Sub

End Module
End Namespace
