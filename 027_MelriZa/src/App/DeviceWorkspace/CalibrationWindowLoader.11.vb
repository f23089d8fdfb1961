' Keeps the main window's commands and the per-window bookkeeping in step with the window database
' and state tables in AppData.ApplicationState. UpdateCommandVisibility reads the connection flag
' and debug counters, then refreshes checkboxes and menus and uses CountLoadedWindows to show or
' hide the search items. The counting and lookup functions walk WindowDatabases by index and read
' WindowStates at the same index, so the two arrays must stay aligned and WindowStates must be at
' least as long. ActivateWindow writes the shared CurrentWindowIndex and calls Activate or
' Deactivate on window states across tab containers, MDI child forms and the fixed-screen
' container. BuildReportLines rebuilds RecentFiles with a block of text lines for each distinct
' measurement.
Imports DevComponents.DotNetBar
Imports MelriZa
Imports TalvaLor, DorroLio
Imports CalneZa

Namespace App.DeviceWorkspace

    Partial Module CalibrationWindowLoader

        ''' <summary>
        ''' Recomputes which main-window commands are shown. The communication line is shown whether
        ''' or not a connection is open, while the alarm, pot and logging commands follow
        ''' IsConnected.
        ''' </summary>
        Public Sub UpdateCommandVisibility()

            AppConfig.MainForm.MainWindow.CommunicationLineVisible = True

            If AppData.ApplicationState.IsConnected Then

                AppConfig.MainForm.MainWindow.AlarmCommand.Visible = True
                AppConfig.MainForm.MainWindow.AlarmSeparator.Visible = True
                AppConfig.MainForm.MainWindow.PotCommandVisible = True
                AppConfig.MainForm.MainWindow.PotSeparator.Visible = True
                ' Or and And here do not short-circuit, so every counter and flag on these lines
                ' is read on each call, whatever the earlier operand gives.
                AppConfig.MainForm.MainWindow.LogF3CommandVisible = DebugFlags.LogChannelCount(0) > 0 Or DebugFlags.ForceLogF3
                ' Needs LogManEnabled, plus either channels at index 4 or the force flag; the
                ' force flag alone does not show the command.
                AppConfig.MainForm.MainWindow.LogManMainCommandVisible = DebugFlags.LogManEnabled And (DebugFlags.LogChannelCount(4) > 0 Or DebugFlags.ForceLogMan)
                AppConfig.MainForm.MainWindow.WriteReadablePageCommandVisible = DebugFlags.ReadablePageCount() > 0
                ' Besides readable pages, the XLS command needs IsExcelVersionSupported, which
                ' reads the registry on every call.
                AppConfig.MainForm.MainWindow.WriteReadableXLSPageCommandVisible = DebugFlags.ReadablePageCount() > 0 And IsExcelVersionSupported()

                AppConfig.MainForm.MainWindow.LogFixedAreaCommand.Visible = DebugFlags.LogChannelCount(1) > 0 Or DebugFlags.ForceLogFixedArea
            Else
                ' When disconnected every command is hidden, including those a force flag would
                ' show when connected.
                AppConfig.MainForm.MainWindow.AlarmCommand.Visible = False
                AppConfig.MainForm.MainWindow.AlarmSeparator.Visible = False
                AppConfig.MainForm.MainWindow.LogF3CommandVisible = False
                AppConfig.MainForm.MainWindow.LogManMainCommandVisible = False
                AppConfig.MainForm.MainWindow.WriteReadablePageCommandVisible = False
                AppConfig.MainForm.MainWindow.WriteReadableXLSPageCommandVisible = False
                AppConfig.MainForm.MainWindow.PotCommandVisible = False
                AppConfig.MainForm.MainWindow.PotSeparator.Visible = False
                AppConfig.MainForm.MainWindow.LogFixedAreaCommand.Visible = False

            End If
            ' Runs after the visibility flags are set, so the menu refresh that follows sees the
            ' final state.
            UpdateLearnCheckBox()
            UpdateEngineCheckBox()
            FindDuplicateControlNames()
            AppConfig.MainForm.RefreshMenus()
            ' CountLoadedWindows also hides the sampling-rate label when it returns zero, so this
            ' call has a side effect as well as giving the count.
            Dim Numeroffscreen As Integer = CountLoadedWindows()
            AppConfig.MainForm.MainWindow.Immaginericerca2.Visible = Numeroffscreen > 0
            AppConfig.MainForm.MainWindow.Testoricerca.Visible = Numeroffscreen > 0
        End Sub
        ''' <summary>
        ''' Reads the default value of the Excel CurVer class key and takes the third dot-separated
        ''' part as the version. For example "Excel.Application.16" splits into three parts, 16 is
        ''' not below 12, so the result is True; "Excel.Application.11" gives False.
        ''' </summary>
        Function IsExcelVersionSupported() As Boolean
            Dim key As Microsoft.Win32.RegistryKey = Nothing
            key = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("\Excel.Application\CurVer", False)

            If key Is Nothing Then
                Return False
            End If
            Dim value As String = CStr(key.GetValue("", Nothing))
            ' The key is closed before parsing, so none of the later return paths leaves it open.
            key.Close()
            If value Is Nothing Then
                Return False
            End If
            Dim ver() As String
            ver = Split(value.ToString, ".")
            ' A value with fewer than three dot-separated parts cannot carry a version number and
            ' counts as unsupported.
            If ver.Length < 3 Then
                Return False
            End If
            ' A non-numeric third part makes CInt throw; the message is logged and control falls
            ' through to Return False.
            Try
                Dim versionecalcolata As Integer = CInt(ver(2))
                If versionecalcolata < 12 Then
                    Return False
                Else
                    Return True
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Returns True if any loaded window's full database path (path, backslash, name,
        ''' extension) starts with folderPath plus a backslash, ignoring case. Folder "C:\Db"
        ''' matches "C:\Db\A.mdb" and files in its subfolders, but not "C:\DbOld\A.mdb".
        ''' </summary>
        Function IsDatabaseLoaded(ByVal folderPath As String) As Boolean
            IsDatabaseLoaded = False
            Dim i As Short
            ' UBound of an empty array is -1, so the loop does not run and the result stays False.
            For i = 0 To UBound(AppData.ApplicationState.WindowDatabases)
                If AppData.ApplicationState.WindowDatabases(i).Loaded Then
                    If (Trim$(AppData.ApplicationState.WindowDatabases(i).Databasepath) & "\" & Trim$(AppData.ApplicationState.WindowDatabases(i).DatabaseName) & Trim$(AppData.ApplicationState.WindowDatabases(i).DatabaseExtension)).ToUpper().StartsWith(folderPath.ToUpper() & "\") Then
                        IsDatabaseLoaded = True
                        Exit Function
                    End If
                End If
            Next i
        End Function
        ''' <summary>
        ''' Upper-cases both the built window path and filePath before comparing, because
        ''' IsSameDatabaseFile compares with case. The loop stops at the first loaded window that
        ''' matches.
        ''' </summary>
        Function IsDatabaseFileLoaded(ByVal filePath As String) As Boolean
            IsDatabaseFileLoaded = False
            Dim i As Short

            For i = 0 To UBound(AppData.ApplicationState.WindowDatabases)
                If AppData.ApplicationState.WindowDatabases(i).Loaded Then
                    If IsSameDatabaseFile(UCase$(Trim$(AppData.ApplicationState.WindowDatabases(i).Databasepath) & "\" & Trim$(AppData.ApplicationState.WindowDatabases(i).DatabaseName) & Trim$(AppData.ApplicationState.WindowDatabases(i).DatabaseExtension.Trim)), UCase$(filePath)) Then
                        IsDatabaseFileLoaded = True
                        Exit For
                    End If
                End If
            Next i
        End Function
        ''' <summary>
        ''' Two paths count as the same file when directory and base name match exactly and the
        ''' extensions agree in their first three characters. The extension includes the dot, so
        ''' ".mdb" and ".mdx" both give ".md" and match.
        ''' </summary>
        Function IsSameDatabaseFile(ByVal firstPath As String, ByVal secondPath As String) As Boolean
            IsSameDatabaseFile = False
            ' And evaluates both comparisons even when the first one fails.
            If System.IO.Path.GetDirectoryName(firstPath) = System.IO.Path.GetDirectoryName(secondPath) And System.IO.Path.GetFileNameWithoutExtension(firstPath) = System.IO.Path.GetFileNameWithoutExtension(secondPath) Then

                'if the extension is the same
                If Left(System.IO.Path.GetExtension(firstPath), 3) = Left(System.IO.Path.GetExtension(secondPath), 3) Then
                    IsSameDatabaseFile = True
                End If
            End If
        End Function
        ''' <summary>
        ''' Counts loaded windows whose state page name equals the page currently shown; unloaded
        ''' slots are skipped even if their page name matches.
        ''' </summary>
        Function CountWindowsWithCurrentName() As Integer
            Dim totale As Integer = 0
            Dim i As Short
            For i = 0 To UBound(AppData.ApplicationState.WindowDatabases)
                If AppData.ApplicationState.WindowDatabases(i).Loaded Then
                    If AppData.ApplicationState.WindowStates(i).PageName = AppEnvironment.DisplayMode.CurrentPageName() Then
                        totale += 1
                    End If
                End If
            Next
            Return totale
        End Function
        ''' <summary>
        ''' Counts loaded windows whose state reports not active; ActivateWindow uses this count to
        ''' decide whether to look through the tab and MDI paths.
        ''' </summary>
        Function CountInactiveWindows() As Integer
            Dim totale As Integer = 0
            Dim i As Short
            For i = 0 To UBound(AppData.ApplicationState.WindowDatabases)
                If AppData.ApplicationState.WindowDatabases(i).Loaded Then
                    If Not AppData.ApplicationState.WindowStates(i).IsActive Then
                        totale += 1
                    End If
                End If
            Next
            Return totale
        End Function
        ''' <summary>
        ''' Counts loaded window slots. When none are loaded it hides the sampling-rate label, but
        ''' it never shows it again when the count is nonzero.
        ''' </summary>
        Function CountLoadedWindows() As Integer
            Dim totale As Integer = 0

            Dim i As Short
            For i = 0 To UBound(AppData.ApplicationState.WindowDatabases)
                If AppData.ApplicationState.WindowDatabases(i).Loaded Then
                    totale += 1
                End If
            Next
            If totale = 0 Then
                AppConfig.MainForm.MainWindow.SBL_SAMPLINGRATE.Visible = False
            End If
            Return totale
        End Function

        ''' <summary>
        ''' Activates the window with the given index and returns whether it was found. The tab or
        ''' MDI path runs only when some loaded window is inactive; if the target was not found
        ''' there, the fixed-screen container is searched.
        ''' </summary>
        Function ActivateWindow(ByVal NumFinestraAttivare As Integer) As Boolean
            ActivateWindow = False
            If CountInactiveWindows() > 0 Then
                ' Asking for the window that is already current returns True at once, without
                ' deactivating any other window.
                If CurrentWindowIndex = NumFinestraAttivare Then
                    Return True
                End If

                If AppData.ApplicationState.LayoutMode = 1 Then
                    ' Walks every document bar of every tab container. Each docked item's control
                    ' is cast to ScreenContent, so any other control type here would throw. The
                    ' loop does not stop on a match, so every other docked window is deactivated.
                    For Each sc As UserControlTabContainer In AppData.ApplicationState.TabContainers
                        For Each bb As Bar In sc.GetDockManager().Bars
                            If bb.DockSide = eDockSide.Document Then
                                For Each itm As BaseItem In bb.Items
                                    Dim win As Integer = CType(CType(itm, DockContainerItem).Control, ScreenContent).GetwindowIndex
                                    If NumFinestraAttivare = win Then
                                        CurrentWindowIndex = NumFinestraAttivare
                                        AppData.ApplicationState.WindowStates(CurrentWindowIndex).Activate()
                                        ' The page tab is switched only when the window has a
                                        ' non-empty page name that differs from the page shown.
                                        If AppEnvironment.DisplayMode.CurrentPageName() <> AppData.ApplicationState.WindowStates(CurrentWindowIndex).PageName And AppData.ApplicationState.WindowStates(CurrentWindowIndex).PageName <> "" Then
                                            AppConfig.MainForm.MainWindow.PagesTabStrip.SelectedTab = AppConfig.MainForm.MainWindow.PagesTabStrip.GetItem(AppData.ApplicationState.WindowStates(CurrentWindowIndex).PageName)
                                        End If
                                        ActivateWindow = True
                                    Else
                                        DeactivateWindow(win)

                                    End If
                                Next
                            End If
                        Next
                    Next
                Else

                    ' IsMetroStyle decides which child form type each entry is cast to; the same
                    ' flag picks the cast both for reading the index and for focusing.
                    For Each x As Object In AppConfig.MainForm.ChildForms
                        If Not x Is Nothing Then
                            Dim t As Integer = 0
                            If AppEnvironment.DisplayMode.IsMetroStyle = False Then
                                t = CType(x, ChildForm_NATIVE).GetwindowIndex()
                            Else
                                t = CType(x, ChildForm_METRO).GetwindowIndex()
                            End If
                            If NumFinestraAttivare = t Then
                                ' If Select, Focus or BringToFront throws, the error is logged and
                                ' neither CurrentWindowIndex nor the window state is changed, so
                                ' the result stays False.
                                Try
                                    If AppEnvironment.DisplayMode.IsMetroStyle = False Then
                                        CType(x, ChildForm_NATIVE).Select()
                                        CType(x, ChildForm_NATIVE).Focus()
                                        CType(x, ChildForm_NATIVE).BringToFront()

                                    Else
                                        CType(x, ChildForm_METRO).Select()
                                        CType(x, ChildForm_METRO).Focus()
                                        CType(x, ChildForm_METRO).BringToFront()
                                    End If

                                    CurrentWindowIndex = NumFinestraAttivare
                                    AppData.ApplicationState.WindowStates(CurrentWindowIndex).Activate()
                                    ActivateWindow = True
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try

                                Exit For
                            End If
                        End If
                    Next
                    ' CurrentWindowIndex is then re-read from the active MDI child, so it follows
                    ' the form that actually holds focus. If that read throws, the earlier value
                    ' is kept.
                    If AppEnvironment.DisplayMode.IsMetroStyle = False Then


                        Try
                            CurrentWindowIndex = CType(DirectCast(AppConfig.MainForm.MainWindow.ActiveMdiChild, ChildForm_NATIVE), ChildForm_NATIVE).GetwindowIndex
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                        ' The For Each casts each child form to the native type. Every form except
                        ' the current one is deactivated.
                        For Each x As ChildForm_NATIVE In AppConfig.MainForm.ChildForms
                            If Not x Is Nothing Then
                                Dim t As Integer = CType(x, ChildForm_NATIVE).GetwindowIndex()
                                If CurrentWindowIndex = t Then
                                Else
                                    DeactivateWindow(t)

                                End If
                            End If
                        Next
                    Else

                        Try
                            CurrentWindowIndex = CType(DirectCast(AppConfig.MainForm.MainWindow.ActiveMdiChild, ChildForm_METRO), ChildForm_METRO).GetwindowIndex
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try
                        For Each x As ChildForm_METRO In AppConfig.MainForm.ChildForms
                            If Not x Is Nothing Then
                                Dim t As Integer = CType(x, ChildForm_METRO).GetwindowIndex()
                                If CurrentWindowIndex = t Then
                                Else
                                    DeactivateWindow(t)

                                End If
                            End If
                        Next

                    End If
                End If
            End If
            ' A target not found among tabs or child forms is looked up among the fixed screens.
            ' The splitter is expanded so the activated fixed screen can be seen.
            If Not ActivateWindow Then
                For Each bb As Bar In AppData.ApplicationState.FixedScreensContainer.GetDockManager().Bars
                    If bb.DockSide = eDockSide.Document Then
                        For Each itm As BaseItem In bb.Items
                            Dim win As Integer = CType(CType(itm, DockContainerItem).Control, ScreenContent).GetwindowIndex
                            If NumFinestraAttivare = win Then
                                CurrentWindowIndex = NumFinestraAttivare
                                AppData.ApplicationState.WindowStates(CurrentWindowIndex).Activate()
                                If Not AppConfig.MainForm.MainWindow.FixedScreensExpandableSplitter.Expanded Then
                                    AppConfig.MainForm.MainWindow.FixedScreensExpandableSplitter.Expanded = True
                                End If
                                ActivateWindow = True

                            Else
                                ' Fixed screens other than the target are deactivated; fixed
                                ' screens are left untouched when the target was found earlier.
                                DeactivateWindow(win)

                            End If
                        Next
                    End If
                Next
            End If

        End Function
        ''' <summary>
        ''' The index must be a valid slot of WindowStates; it is used directly.
        ''' </summary>
        Sub DeactivateWindow(ByVal NumeroDaDisattivare As Integer)
            AppData.ApplicationState.WindowStates(NumeroDaDisattivare).Deactivate()
        End Sub
        ''' <summary>
        ''' Returns -1 when no window is loaded; otherwise a negative CurrentWindowIndex is stored
        ''' back as 0, so -1 with two loaded windows becomes 0. The count call can also hide the
        ''' sampling-rate label.
        ''' </summary>
        Function GetCurrentWindowIndex() As Integer
            If CountLoadedWindows() > 0 Then
                If CurrentWindowIndex < 0 Then
                    CurrentWindowIndex = 0
                End If
                Return CurrentWindowIndex
            Else
                Return -1

            End If
        End Function

        ''' <summary>
        ''' Rebuilds RecentFiles from the updatable controls of one window, or of all windows when
        ''' windowinde is -1. Each distinct measurement adds a name line and, if its database can be
        ''' selected, a description line, the expanded report template and two spacer lines.
        ''' </summary>
        Sub BuildReportLines(ByVal windowinde As Short)

            Dim tabl_can As String = ""
            Dim my_tag As String = ""
            Dim path_file As String = ""
            Dim name_file As String = ""
            Dim ext_file As String = ""

            ' Resets RecentFiles to a single element; index 0 is never assigned, so real lines
            ' start at index 1.
            ReDim RecentFiles(0)
            Dim MisureTrovate As New List(Of String)
            For Each cccw As CtrlWinClass In AppData.ApplicationState.ControlList
                If cccw.windowindex = windowinde Or windowinde = -1 Then
                    If cccw.CtrlAggiornabile Then
                        Select Case cccw.tipo
                            ' Only these control types contribute report lines; the rest are
                            ' skipped.
                            Case 2, 4, 5, 6, 11, 13, 103, 104, 105, 110
                                ' The list removes duplicates across windows, so a measurement
                                ' shown by several controls is reported once; empty names are
                                ' skipped.
                                If Not MisureTrovate.Contains(cccw.DbMisCompleto_get) And cccw.DbMisCompleto_get <> "" Then

                                    MisureTrovate.Add(cccw.DbMisCompleto_get)

                                    my_tag = cccw.DbMisCompleto_get
                                    dividi_nome_file(my_tag, ext_file, tabl_can, path_file)

                                    ' Each line grows the array by one element with ReDim
                                    ' Preserve.
                                    ReDim Preserve RecentFiles(UBound(RecentFiles) + 1)
                                    RecentFiles(UBound(RecentFiles)) = AppConfig.MainForm.Translate(NameOf(frmInfoECU), NameOf(frmInfoECU.DEVICENAME), Nothing) & " " & tabl_can

                                    ' If the database cannot be selected, only the name line is
                                    ' added for this measurement.
                                    If AppData.ApplicationState.WindowDatabases(cccw.windowindex).setCurrentDtb(AppConfig.MainForm.DatabaseFolder, AppConfig.MainForm.DatabaseProvider, my_tag, AppConfig.MainForm.DeviceTable) Then

                                        Dim base_puro As String = ""
                                        Dim encrypted As Boolean = False
                                        DeviceProperties.GetMainDevicePropertiesByDeviceIndex(AppConfig.MainForm.DeviceTable, AppConfig.MainForm.CommChannels(0).ECTCommObj, CommModes.Standard, AppData.ApplicationState.IsConnected, encrypted, True, True, AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.DeviceIsEncrypted, base_puro, AppConfig.MainForm.DeviceTable.GetDevice_Index(cccw.DbMisCompleto_get))

                                        ' The value stored here is then read back as the key into
                                        ' DevIDVAR when building the device information.
                                        cccw.DbMisBasePuro_set(base_puro)
                                        ReDim Preserve RecentFiles(UBound(RecentFiles) + 1)
                                        ' Reads the first row of TabCan, which throws if the table
                                        ' has no rows.
                                        RecentFiles(UBound(RecentFiles)) = AppConfig.MainForm.Translate(NameOf(frmInfoECU), NameOf(frmInfoECU.DESCRIPTION), Nothing) & " " & CStr(AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("TabCan").Rows(0).Item("Descrizione"))

                                        Dim ChannelTab_MisuraCorrente As DataTable = AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("Channels")
                                        ' Called before DeviceInformation is read, so the
                                        ' ReportStructure read below comes after this step.
                                        EFIDbModule.CreadeviceInformationDaTabCanInfo(AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset, AppConfig.MainForm.CommChannels(0).ECTCommObj.DevIDVAR(cccw.DbMisBasePuro_get).ElfOriented)

                                        Dim ReportStructure As String = ""
                                        Dim RepeatedStructure As String = ""
                                        Dim dtb_anagrafica_Misure_MisuraCorrente As DataTable = AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso.Dataset.Tables("DeviceInformation")
                                        ReportStructure = CStr(dtb_anagrafica_Misure_MisuraCorrente.Rows(0).Item("ReportStructure"))
                                        RepeatedStructure = FormatValueTemplate(ReportStructure, AppData.ApplicationState.WindowDatabases(cccw.windowindex).update_controllo_da_vettore_DbDeviceDiverso, cccw.DbMisBasePuro_get, ChannelTab_MisuraCorrente)
                                        ReDim Preserve RecentFiles(UBound(RecentFiles) + 1)
                                        RecentFiles(UBound(RecentFiles)) = RepeatedStructure


                                        ' Two single-space lines separate each measurement's block
                                        ' from the next.
                                        ReDim Preserve RecentFiles(UBound(RecentFiles) + 1)
                                        RecentFiles(UBound(RecentFiles)) = " "
                                        ReDim Preserve RecentFiles(UBound(RecentFiles) + 1)
                                        RecentFiles(UBound(RecentFiles)) = " "


                                    End If
                                End If
                        End Select
                    End If
                End If
            Next

        End Sub
        ''' <summary>
        ''' Counts controls in the given window that are both enabled for communication and
        ''' updatable. Unlike BuildReportLines, -1 is not treated as all windows.
        ''' </summary>
        Function CountCommunicatingControls(ByVal windowinde As Short) As Short
            CountCommunicatingControls = 0
            For Each cccw As CtrlWinClass In AppData.ApplicationState.ControlList
                If cccw.windowindex = windowinde Then
                    If cccw.AbilitatoAllaComunicazione Then
                        If cccw.CtrlAggiornabile Then
                            CountCommunicatingControls += 1
                        End If
                    End If
                End If
            Next
        End Function
    End Module

End Namespace
