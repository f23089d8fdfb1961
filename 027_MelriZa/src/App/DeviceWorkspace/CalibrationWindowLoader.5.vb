' Manages the controls that belong to each window and the windows that show them. A window is
' addressed by one index shared by WindowSettings, ChildForms, ScreenContents and WindowHandlers,
' and each control in ControlList records its window in windowindex. CreateChildWindow builds
' either a hidden MDI child form or a ScreenContent docked as a tab, and wraps it in a
' WindowHandler. The dock tab handlers route tab changes and closes back to that handler by index.
' The other routines regroup a window's controls by database path, decide which controls take part
' in communication, build the status bar from them and choose the engine database among the loaded
' windows.
Imports MelriZa
Imports CalneZa

Namespace App.DeviceWorkspace
Partial Module CalibrationWindowLoader

    ''' <summary>
    ''' Regroups the controls of window alreadyConnected so that those sharing a full database path
    ''' (compared trimmed and upper-cased) sit together. It does this by replacing them with clones
    ''' appended to ControlList in grouped order. Groups follow the order in which each path first
    ''' appears, so paths A, B, A become A, A, B.
    ''' </summary>
    Public Sub SortWindowControls(ByVal alreadyConnected As Short)
        Dim mykey As String, pathApp As String
        Dim k As TalvaLor.CtrlWinClass
        Dim f As Integer
        Dim tmpCollection As New Collection

        tmpCollection.Clear()

        ' f is the window's declared object count and bounds the grouping loop; zero means there
        ' is nothing to regroup.
        f = AppData.ApplicationState.WindowSettings(alreadyConnected).QuantitaOggettiFinestra

        Dim nowLenguageIndex As Integer

        If f = 0 Then Exit Sub

        ' The sorted flag is reset on every control, not only this window's, because later passes
        ' and the removal step rely on True meaning "moved in this call".
        For Each k In AppData.ApplicationState.ControlList
            k.sorted = False
        Next


        nowLenguageIndex = 0
        ' Each pass takes the path of the first unsorted control of the window, then clones every
        ' unsorted control with that path. It ends when no unsorted control is left or when the
        ' clone count reaches f. With f=3 and paths A, B, A, C, the pass for B brings the count to
        ' 3 and the C control is left in place.
        Do
            pathApp = Nothing
            For Each k In AppData.ApplicationState.ControlList
                If k.windowindex = alreadyConnected Then
                    If k.sorted = False Then
                        pathApp = Trim(UCase(k.DbMisCompleto_get))
                        Exit For
                    End If
                End If
            Next

            ' No unsorted control is left in this window, so the loop stops even if fewer than f
            ' were counted.
            If pathApp Is Nothing Then
                Exit Do
            End If

            For Each k In AppData.ApplicationState.ControlList
                If k.windowindex = alreadyConnected Then
                    If k.sorted = False Then
                        If pathApp = Trim(UCase(k.DbMisCompleto_get)) Then
                            'UGUALI
                            nowLenguageIndex += 1
                            Dim kTemp As New TalvaLor.CtrlWinClass
                            ' A clone is stored so the original can be removed through its old key
                            ' while the copy is re-added under a new one.
                            kTemp = k.Clone()


                            'CREO LA CHIAVE
                            mykey = BuildTimestampedId(alreadyConnected, kTemp.ID)
                            kTemp.MyKeyInCollection = mykey
                            tmpCollection.Add(kTemp, mykey)
                            k.sorted = True
                        End If
                    End If
                End If
            Next k
        Loop While nowLenguageIndex < f


        ' Originals are removed only after all clones are made, so the searches above still see
        ' them; the clones are then appended at the end of ControlList in grouped order.
        For Each k In AppData.ApplicationState.ControlList
            If k.sorted = True Then
                eliminaUnCtrlDirettamente(k)
            End If
        Next k

        For Each k In tmpCollection
            AppData.ApplicationState.ControlList.Add(k, k.MyKeyInCollection)
        Next
    End Sub


    ''' <summary>
    ''' Removes one control from ControlList by its collection key. If its CalibrazionePassaggio
    ''' carries a non-blank GUID, message 1100 is first sent for it through CommandSender.
    ''' </summary>
    Public Sub eliminaUnCtrlDirettamente(ByVal oCtrl As TalvaLor.CtrlWinClass)
        If New String(oCtrl.CalibrazionePassaggio.ECTObjectGUID).Trim() <> "" Then
            CalibrationMessaging.CommandSender.SendMessage(oCtrl.CalibrazionePassaggio, 1100, Nothing)
        End If

        'destroy
        AppData.ApplicationState.ControlList.Remove(oCtrl.MyKeyInCollection)

    End Sub


    ''' <summary>
    ''' Creates the display for window alreadyConnected and its WindowHandler with the given
    ''' position, size, icon and database map. With LayoutMode 0 and a non-empty mappaDb it makes a
    ''' hidden MDI child form (native or Metro, depending on the display mode); otherwise it makes a
    ''' hidden ScreenContent added as a dock tab. Returns False only for a negative index.
    ''' </summary>
    Public Function CreateChildWindow(ByVal alreadyConnected As Short, ByVal py_left As Integer, ByVal py_top As Integer, ByVal py_width As Integer, ByVal py_height As Integer, ByVal pyIcona As Icon, ByVal mappaDb As String, ByVal nomeBarraLavoro As String, ByVal nomeDef As String, ByVal nascondiMaximize As Boolean) As Boolean

        If alreadyConnected < 0 Then Return False

        AppConfig.MainForm.ListView1.Refresh()


        ' The three per-window arrays grow together so the index is valid in each; the length
        ' check uses ChildForms alone, so all three are expected to stay the same size. ReDim
        ' Preserve to alreadyConnected gives alreadyConnected+1 slots, so index 4 on a 2-slot
        ' array yields 5 slots and keeps the existing entries.
        If AppConfig.MainForm.ChildForms Is Nothing Then
            'primo ingresso
            ReDim Preserve AppData.ApplicationState.ScreenContents(alreadyConnected)
            ReDim Preserve AppConfig.MainForm.ChildForms(alreadyConnected)
            ReDim Preserve AppData.ApplicationState.WindowHandlers(alreadyConnected)
        Else

            If alreadyConnected >= AppConfig.MainForm.ChildForms.Length Then
                ReDim Preserve AppData.ApplicationState.ScreenContents(alreadyConnected)
                ReDim Preserve AppConfig.MainForm.ChildForms(alreadyConnected)
                ReDim Preserve AppData.ApplicationState.WindowHandlers(alreadyConnected)
            End If
        End If

        If AppData.ApplicationState.LayoutMode = 0 And mappaDb <> "" Then

            If Not AppEnvironment.DisplayMode.UseMetroStyle Then
                AppConfig.MainForm.ChildForms(alreadyConnected) = New ChildForm_NATIVE(alreadyConnected)
                ' MaximizeBox takes nascondiMaximize unchanged, so True shows the maximize box.
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).MaximizeBox = nascondiMaximize
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Visible = False
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Text = NormalizeDevicePath(nomeDef)
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).MdiParent = frmMDI
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Left = py_left
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Top = py_top
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Width = py_width
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).Height = py_height
                ' The form serves as the handler's window, and its MainContainer as the area where
                ' controls are placed.
                AppData.ApplicationState.WindowHandlers(alreadyConnected) = New DisplayEditor.WindowHandler(CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE), CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_NATIVE).MainContainer, alreadyConnected)
            Else
                AppConfig.MainForm.ChildForms(alreadyConnected) = New ChildForm_METRO(alreadyConnected)
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).MaximizeBox = nascondiMaximize
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Visible = False
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Text = NormalizeDevicePath(nomeDef)
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).MdiParent = frmMDI
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Left = py_left
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Top = py_top
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Width = py_width
                CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).Height = py_height
                AppData.ApplicationState.WindowHandlers(alreadyConnected) = New DisplayEditor.WindowHandler(CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO), CType(AppConfig.MainForm.ChildForms(alreadyConnected), ChildForm_METRO).MainContainer, alreadyConnected)
            End If
            AppData.ApplicationState.WindowHandlers(alreadyConnected).WindowIcon = pyIcona
            AppData.ApplicationState.WindowHandlers(alreadyConnected).DatabaseMap = mappaDb
            AppData.ApplicationState.WindowHandlers(alreadyConnected).UsesDefaultContainer = False
        Else
            ' In the tabbed layout the ScreenContent is both the window and its container, and
            ' geometry goes through the handler's setters instead of form properties.
            AppData.ApplicationState.ScreenContents(alreadyConnected) = New ScreenContent(alreadyConnected)
            AppData.ApplicationState.ScreenContents(alreadyConnected).Visible = False
            AppData.ApplicationState.ScreenContents(alreadyConnected).Text = NormalizeDevicePath(nomeDef)
            AppData.ApplicationState.WindowHandlers(alreadyConnected) = New DisplayEditor.WindowHandler(AppData.ApplicationState.ScreenContents(alreadyConnected), AppData.ApplicationState.ScreenContents(alreadyConnected), alreadyConnected)
            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetLeft(py_left)
            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetTop(py_top)
            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetWidth(py_width)
            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetHeight(py_height)

            AppData.ApplicationState.WindowHandlers(alreadyConnected).WindowIcon = pyIcona
            AppData.ApplicationState.WindowHandlers(alreadyConnected).DatabaseMap = mappaDb

            ' Only this branch assigns a new InstanceId.
            AppData.ApplicationState.WindowHandlers(alreadyConnected).InstanceId = Guid.NewGuid.ToString()

            Dim cntTo As UserControlTabContainer
            ' A non-empty map selects the page found by FindPageByKey; an empty one uses the
            ' default tab container, which is recorded in UsesDefaultContainer.
            If mappaDb <> "" Then
                cntTo = FindPageByKey(mappaDb)
                AppData.ApplicationState.WindowHandlers(alreadyConnected).UsesDefaultContainer = False
            Else
                cntTo = AppData.ApplicationState.DefaultTabContainer
                AppData.ApplicationState.WindowHandlers(alreadyConnected).UsesDefaultContainer = True
            End If

            Dim bar1 As DevComponents.DotNetBar.Bar = Nothing
            ' The named bar is used if it is found; an empty name or a failed lookup falls back to
            ' the container's first document bar.
            If nomeBarraLavoro <> "" Then
                bar1 = cntTo.GetBarByName(nomeBarraLavoro)
            End If
            If bar1 Is Nothing Then
                bar1 = cntTo.GetFirstDocumentBar()
            End If

            Dim c As New DevComponents.DotNetBar.DockContainerItem()
            c.Text = NormalizeDevicePath(nomeDef)
            c.Control = AppData.ApplicationState.ScreenContents(alreadyConnected)
            Dim r As Integer = bar1.Items.Add(c)

            ' A hidden bar is shown and laid out again so the newly added tab appears.
            If bar1.Visible = False Then
                bar1.Visible = True
                bar1.RecalcLayout()
                bar1.Refresh()
            End If

            bar1.Font = New System.Drawing.Font(bar1.Font.FontFamily, GetCustomFontSize)

            ' Removing the handler before adding it keeps one subscription per bar, since the same
            ' bar can receive tabs for several windows.
            RemoveHandler bar1.DockTabChange, AddressOf OnDockTabChanged
            AddHandler bar1.DockTabChange, AddressOf OnDockTabChanged
            ' The close callback lets the handler close a tab through CloseFirstDockTab.
            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetCloseTabCallback(New DisplayEditor.WindowHandler.VoidCallback(AddressOf CloseFirstDockTab))
        End If

        Return True
    End Function

    ''' <summary>
    ''' On a dock tab switch, maps the new tab's ScreenContent back to its window index and
    ''' activates that window's handler. Tabs without a control, or not visible, are ignored.
    ''' </summary>
    Public Sub OnDockTabChanged(ByVal sender As Object, ByVal c As DevComponents.DotNetBar.DockTabChangeEventArgs)
        Try

            Dim m As DevComponents.DotNetBar.DockContainerItem = c.NewTab
            Dim fRefreshed As Integer

            If m.Control Is Nothing Then Exit Sub

            If m.Visible = False Then Exit Sub

            fRefreshed = CType(m.Control, ScreenContent).GetwindowIndex
            AppData.ApplicationState.WindowHandlers(fRefreshed).Activate(True)
        Catch ex As Exception
            'al momento fare niente (per problemi con modifica lingua) in seguito vedremo
            'ad esmepio controlla che il barcontrol non abbia un dockcontainer item null quando non passi dinamico a socket
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Closes the first item of the bar, so the bar must hold at least one item.
    ''' </summary>
    Public Sub CloseFirstDockTab(ByVal bar As DevComponents.DotNetBar.Bar)
        bar.CloseDockTab(bar.Items(0))
    End Sub

    ''' <summary>
    ''' Routes a dock tab close to the window's handler as a user-initiated FormClosing, so tabs and
    ''' MDI forms share the same closing logic. Whatever the handler sets in Cancel is copied back
    ''' and can stop the tab from closing.
    ''' </summary>
    Public Sub OnDockTabClosing(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.DockTabClosingEventArgs)
        Dim xx As Integer = CType(e.DockContainerItem.Control, ScreenContent).GetwindowIndex
        Dim ss As New System.Windows.Forms.FormClosingEventArgs(CloseReason.UserClosing, False)

        AppData.ApplicationState.WindowHandlers(xx).OnFormClosing(sender, ss)

        e.Cancel = ss.Cancel
    End Sub

    ''' <summary>
    ''' Rebuilds the status bar of window alreadyConnected with one item per distinct communication
    ''' device used by its enabled, updatable controls, and stores the device index on each control.
    ''' Each device is looked up with FindCommIndex first, so controls sharing a device reuse one
    ''' item.
    ''' </summary>
    Public Sub RefreshStatusBarItems(ByVal alreadyConnected As Integer)

        Dim k As TalvaLor.CtrlWinClass
        Dim i As Integer

        AppData.ApplicationState.WindowHandlers(alreadyConnected).ClearStatusBar()

        For Each k In AppData.ApplicationState.ControlList

            If k.windowindex = alreadyConnected Then
                If k.AbilitatoAllaComunicazione = True Then
                    If k.CtrlAggiornabile Then
                        i = AppData.ApplicationState.WindowHandlers(alreadyConnected).FindCommIndex(k)

                        If i = -1 Then
                            ' A new device is registered with its base path and the CAN id read
                            ' from the first communication form's DevIDVAR entry for that path.
                            i = AppData.ApplicationState.WindowHandlers(alreadyConnected).AddCommDevice(k.DbMisBasePuro_get, AppConfig.MainForm.CommunicationForms(0).ECTCommObj.DevIDVAR(k.DbMisBasePuro_get).AnswerBaseCANId_Application)

                            ' The item is appended to the StatusStrip named "info" on the host
                            ' control. Its Name is the device index as text: Str(2) gives " 2" and
                            ' Trim turns it into "2". Its Tag holds the base path.
                            CType(AppData.ApplicationState.WindowHandlers(alreadyConnected).HostControl.Controls("info"), StatusStrip).Items.Add("-")
                            Dim lastIndexSBP As Integer = CType(AppData.ApplicationState.WindowHandlers(alreadyConnected).HostControl.Controls("info"), StatusStrip).Items.Count - 1
                            CType(AppData.ApplicationState.WindowHandlers(alreadyConnected).HostControl.Controls("info"), StatusStrip).Items(lastIndexSBP).Name = Trim(Str(i))
                            CType(AppData.ApplicationState.WindowHandlers(alreadyConnected).HostControl.Controls("info"), StatusStrip).Items(lastIndexSBP).Tag = k.DbMisBasePuro_get
                            AppData.ApplicationState.WindowHandlers(alreadyConnected).SetCommItemName(i, Trim(Str(i)))

                            AddHandler CType(AppData.ApplicationState.WindowHandlers(alreadyConnected).HostControl.Controls("info"), StatusStrip).Items(lastIndexSBP).Click, AddressOf AppData.ApplicationState.WindowHandlers(alreadyConnected).OnStatusItemClick
                        End If
                        ' This is set for found and new devices alike, before the control's
                        ' address and size are recalculated for the current addressing mode.
                        k.CommIdListIndex = i

                        'qui rivediamoci l'indirizzamento
                        k.VarAddressAndSize.RicalcolaIndirizzoASize(AppConfig.MainForm.CommunicationForms(0).ECTCommObj, k.DbMisBasePuro_get, AppData.ApplicationState.AddressingMode)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Marks which controls of window alreadyConnected take part in communication: those with tipo
    ''' 1 or ID 0 are excluded, and all others are included. RefreshStatusBarItems and
    ''' SelectDatabaseFile only consider controls with this flag set, so this must run first for the
    ''' flag to take effect.
    ''' </summary>
    Public Sub SetCommunicationEnabled(ByVal alreadyConnected As Integer)
        Dim k As TalvaLor.CtrlWinClass

        For Each k In AppData.ApplicationState.ControlList
            If k.windowindex = alreadyConnected Then
                If k.tipo = 1 Or k.ID = 0 Then
                    k.AbilitatoAllaComunicazione = False
                Else
                    k.AbilitatoAllaComunicazione = True
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Two controls count as the same when base path, address and size, and full path all match.
    ''' All three comparisons are evaluated, since And does not short-circuit.
    ''' </summary>
    Public Function AreSameControl(ByVal c As TalvaLor.CtrlWinClass, ByVal c2 As TalvaLor.CtrlWinClass) As Boolean
        Dim found As Boolean = False

        If c.DbMisBasePuro_get = c2.DbMisBasePuro_get And
            c.VarAddressAndSize.Equals(c2.VarAddressAndSize) And
            c.DbMisCompleto_get = c2.DbMisCompleto_get Then found = True

        Return found
    End Function

    ''' <summary>
    ''' Returns the first control in ControlList with the given window index and ID, and sets
    ''' trovato. On a miss it returns a new empty control rather than Nothing, so callers must test
    ''' trovato.
    ''' </summary>
    Public Function FindControl(ByVal alreadyConnected As Integer, ByVal py_id As Integer, ByRef trovato As Boolean) As TalvaLor.CtrlWinClass

        Dim k As TalvaLor.CtrlWinClass

        trovato = False

        For Each k In AppData.ApplicationState.ControlList
            If k.windowindex = alreadyConnected And k.ID = py_id Then
                trovato = True : Return k
            End If
        Next

        Return New TalvaLor.CtrlWinClass
    End Function


    ''' <summary>
    ''' Asks the handler of each loaded window that has at least one object to refresh its controls;
    ''' WindowHandlers is expected to hold an entry for every such index.
    ''' </summary>
    Public Sub RefreshLoadedWindows()
        Dim i As Integer, d As Integer
        d = UBound(AppData.ApplicationState.WindowSettings)
        For i = 0 To d
            If AppData.ApplicationState.WindowSettings(i).Loaded Then
                If AppData.ApplicationState.WindowSettings(i).QuantitaOggettiFinestra > 0 Then
                    AppData.ApplicationState.WindowHandlers(i).RefreshControls()
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets EngineDatabasePath to the first existing database file, among enabled updatable
    ''' controls of loaded windows, for which DeviceTable.DtbHaEngineOnOff returns True. Windows are
    ''' scanned in index order and controls in ControlList order. The path is cleared first, so it
    ''' stays empty when nothing qualifies.
    ''' </summary>
    Public Sub SelectDatabaseFile()

        Dim k As TalvaLor.CtrlWinClass
        Dim pathAttuale As String, oldpand As String
        Dim n As Short, i As Integer

        pathAttuale = ""
        oldpand = EngineDatabasePath
        EngineDatabasePath = ""

        n = UBound(AppData.ApplicationState.WindowSettings)

        For i = 0 To n
            If AppData.ApplicationState.WindowSettings(i).Loaded Then
                ' pathAttuale holds the last path checked in this window, so a run of controls on
                ' the same path, as left by SortWindowControls, is checked once; a path that
                ' recurs later is checked again.
                pathAttuale = ""
                ' Once a path is found, later windows are skipped here, because Exit For leaves
                ' only the inner loop.
                If EngineDatabasePath = "" Then
                    If AppData.ApplicationState.WindowSettings(i).Loaded Then
                        For Each k In AppData.ApplicationState.ControlList
                            If k.windowindex = i Then
                                If k.AbilitatoAllaComunicazione Then
                                    If k.CtrlAggiornabile Then
                                        If k.DbMisCompleto_get <> "" Then
                                            If Trim(UCase(k.DbMisCompleto_get)) <> pathAttuale Then
                                                'verificare se esiste il database
                                                If IO.File.Exists(k.DbMisCompleto_get) Then
                                                    If AppConfig.MainForm.DeviceTable.DtbHaEngineOnOff(k.DbMisCompleto_get) Then
                                                        'controllato se il sistema è online
                                                        EngineDatabasePath = k.DbMisCompleto_get
                                                        Exit For
                                                    End If
                                                End If
                                                pathAttuale = Trim(UCase(k.DbMisCompleto_get))
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        Next k
                    End If
                End If
            End If
        Next

        ' DefaultTitle is cleared only when a different, non-blank path was chosen.
        If EngineDatabasePath <> oldpand Then
            If Trim(EngineDatabasePath) <> "" Then
                DefaultTitle = ""
            End If
        End If
    End Sub

End Module
End Namespace
