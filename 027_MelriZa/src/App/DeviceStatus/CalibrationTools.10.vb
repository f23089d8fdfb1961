' Manages which loaded page window is active, and also offers a control-thumbnail capture, a
' database password change and the main-form command visibility refresh. Loaded slots live in
' FormStates, and each slot's controller sits at the same index in ItemControllers.
' ActivateWindowByIndex looks up the requested index among docked tabs, child forms or fixed
' screens. It calls Activate on the match, stores the index in currentActivePageNO and passes the
' non-matching windows to CloseWindowByIndex, which calls Deactivate. GetActiveWindowIndex and the
' counting helpers read that same shared state.
Imports MelriZa
Imports MelriZaCommon
Imports CalneZa.CommonModuleAC

Namespace App.DeviceStatus
    Partial Module CalibrationTools

        ''' <summary>The active page's window index; -1 until a page is active (CloseWindowByIndex passes over it).</summary>
        Public currentActivePageNO As Integer = -1

        ''' <summary>
        ''' Draws the control full size into a scratch bitmap through PrintWindowContent, then
        ''' StretchBlts it into a new bmp whose longer side is at most maxsize, keeping the aspect
        ''' ratio. Example: an 800x600 control with maxsize 200 gives 200 x 200*(600/800) = 200x150.
        ''' A 300x200 control with maxsize 100 gives 100 x 66.67, which rounds to 67 when assigned
        ''' to the Integer. Returns False and leaves bmp unchanged when either dimension is zero.
        ''' </summary>
        Public Function CaptureControlBitmap(ByVal ctrl As Control, ByRef bmp As Bitmap, ByVal maxsize As Integer) As Boolean

            Dim destwidth As Integer 'risultanti a seconda 
            Dim destheight As Integer 'delle proporzioni
            Dim dest As Graphics 'graphics bmp destinazione (miniatura)
            Dim srcwidth As Integer 'dimensioni sorgente
            Dim srcheight As Integer
            Dim bmpCtrl As Graphics
            Dim bmpimage As Bitmap
            Dim hdest As IntPtr
            Dim hsrc As IntPtr


            Dim ControlGr = ctrl.CreateGraphics
            ControlGr.Dispose()

            srcwidth = ctrl.Width
            srcheight = ctrl.Height


            ' A zero width or height would divide by zero in the ratio below and would make an
            ' invalid Bitmap size.
            If srcwidth = 0 Or srcheight = 0 Then Return False

            ' Square controls take the Else branch, and both branches give the same result for
            ' them.
            If srcwidth > srcheight Then
                If srcwidth > maxsize Then
                    destwidth = maxsize
                Else
                    destwidth = srcwidth
                End If
                ' The ratio is a Double, so the product is rounded to Integer on assignment rather
                ' than truncated.
                destheight = destwidth * (srcheight / srcwidth)
            Else
                If srcheight > maxsize Then
                    destheight = maxsize
                Else
                    destheight = srcheight
                End If
                destwidth = destheight * (srcwidth / srcheight)
            End If

            ' The scratch bitmap is full source size, so PrintWindowContent has an unscaled
            ' surface to draw on. Scaling happens only in the StretchBlt below.
            bmpimage = New Bitmap(srcwidth, srcheight)
            bmpCtrl = Graphics.FromImage(bmpimage)   ' as a template just to get the handle.
            hsrc = bmpCtrl.GetHdc()

            ' Receives the control's window handle and the scratch bitmap's HDC, which StretchBlt
            ' then reads as its source rectangle.
            PrintWindowContent(ctrl.Handle, hsrc)

            bmp = New Bitmap(destwidth, destheight)
            dest = Graphics.FromImage(bmp)
            hdest = dest.GetHdc

            ' Copies the whole srcwidth x srcheight rectangle into the destwidth x destheight
            ' rectangle, so the stretch does the downscaling.
            StretchBlt(hdest, 0, 0, destwidth, destheight, hsrc, 0, 0, srcwidth, srcheight, CInt(13369376)) 'SRCCOPY=13369376

            ' Each HDC is released before its Graphics is disposed, because a Graphics cannot be
            ' used while its HDC is held. bmp is kept for the caller, and the scratch bitmap is
            ' disposed.
            dest.ReleaseHdc(hdest)
            bmpCtrl.ReleaseHdc(hsrc)
            dest.Dispose()
            bmpCtrl.Dispose()
            bmpimage.Dispose()


            Return True

        End Function

        ''' <summary>
        ''' Opens the database at path DB for writing (readonly False) with upassword starting
        ''' empty. It then passes upassword as the first argument of EFIDtbSetNewParola and pss as
        ''' the second, and disposes the database object afterwards.
        ''' </summary>
        Public Sub SetDatabaseNewPassword(ByVal DB As String, ByVal pss As String)
            Dim currentDB As DorroLio.EFITBaseNET

            Dim [readonly] As Boolean = False
            Dim upassword As String = ""
            currentDB = New DorroLio.EFITBaseNET
            DorroLio.EFIDbModule.EFIDbOpen(currentDB, DB, [readonly], upassword, False, False)

            currentDB.EFIDtbSetNewParola(upassword, pss)

            currentDB.Dispose()

        End Sub

        ''' <summary>
        ''' Refreshes main-form command visibility. The communication line is shown in both cases.
        ''' With the grid hidden, the alarm, log, page-export, pot and fixed-area commands are
        ''' hidden. With the grid shown, each log command depends on LogService counts or flags. The
        ''' search image and text then appear only when at least one slot is loaded.
        ''' </summary>
        Public Sub UpdateCommandVisibility()
            AppContext.AppContext.MainForm.CommunicationLineVisible = True

            If Not IsGridVisible Then

                AppContext.AppContext.MainForm.AlarmCommand.Visible = False
                AppContext.AppContext.MainForm.AlarmSeparator.Visible = False
                AppContext.AppContext.MainForm.LogF3CommandVisible = False
                AppContext.AppContext.MainForm.LogManMainCommandVisible = False
                AppContext.AppContext.MainForm.WriteReadablePageCommandVisible = False
                AppContext.AppContext.MainForm.WriteReadableXLSPageCommandVisible = False
                AppContext.AppContext.MainForm.PotCommandVisible = False
                AppContext.AppContext.MainForm.PotSeparator.Visible = False
                AppContext.AppContext.MainForm.LogFixedAreaCommand.Visible = False

            Else

                AppContext.AppContext.MainForm.AlarmCommand.Visible = True
                AppContext.AppContext.MainForm.AlarmSeparator.Visible = True
                AppContext.AppContext.MainForm.PotCommandVisible = True
                AppContext.AppContext.MainForm.PotSeparator.Visible = True
                ' Example: GetGlobalLogCount(0) = 0 and UseFormatLogFN False hides the command,
                ' and either condition alone shows it. And/Or here do not short-circuit, so every
                ' LogService call is evaluated.
                AppContext.AppContext.MainForm.LogF3CommandVisible = LogService.GetGlobalLogCount(0) > 0 Or LogService.UseFormatLogFN
                AppContext.AppContext.MainForm.LogManMainCommandVisible = LogService.EnableLogManMain And
                    (LogService.GetGlobalLogCount(4) > 0 Or LogService.EnableCustomLogMan)
                AppContext.AppContext.MainForm.WriteReadablePageCommandVisible = LogService.GetGlobalLogPageCount() > 0
                ' The XLS export also needs IsExcelVersionSupported, which reads the registry each
                ' time this runs.
                AppContext.AppContext.MainForm.WriteReadableXLSPageCommandVisible = LogService.GetGlobalLogPageCount() > 0 And IsExcelVersionSupported()
                AppContext.AppContext.MainForm.LogFixedAreaCommand.Visible = LogService.GetGlobalLogCount(1) > 0 Or LogService.HistoryWindowEnabled

            End If

            UpdateLearnCheckbox()
            UpdateEngineCheckbox()
            ' The Boolean result is discarded, so only whatever the call does besides returning
            ' matters here.
            HasDuplicateDisplayNames()

            AppContext.AppContext.RedrawSplitterPot()
            ' CountLoadedDatabases also hides the sampling-rate label when the count is zero.
            Dim i = CountLoadedDatabases()

            AppContext.AppContext.MainForm.Immaginericerca2.Visible = i > 0
            AppContext.AppContext.MainForm.Testoricerca.Visible = i > 0

        End Sub

        ''' <summary>
        ''' Reads the default value of HKCR\Excel.Application\CurVer, splits it on dots and requires
        ''' the third part to be an integer of at least 12. Example: "Excel.Application.16" splits
        ''' into three parts, and 16 &gt;= 12 returns True. A missing key, a missing value or fewer
        ''' than three parts returns False.
        ''' </summary>
        Public Function IsExcelVersionSupported() As Boolean
            Dim RKey As Microsoft.Win32.RegistryKey = Nothing
            Dim RVal As String

            RKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("Excel.Application\CurVer", False)
            If RKey Is Nothing Then Return (False)

            RVal = CStr(RKey.GetValue("", Nothing))
            RKey.Close()
            If RVal Is Nothing Then Return (False)

            Dim s As String() = Split(RVal.ToString, ".")
            If s.Length < 3 Then Return (False)


            ' A non-numeric third part makes CInt throw, and that is logged and reported as False.
            ' Any parts after the third are ignored.
            Try
                Dim version As Integer = CInt(s(2))
                If version < 12 Then Return (False)
                Return (True)
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return (False)
            End Try

        End Function


        ''' <summary>
        ''' Case-insensitively checks whether any loaded slot's database file lies anywhere under
        ''' the folder given in path, including subfolders. Example: "C:\Data" matches
        ''' "C:\Data\a.mdb" and "C:\Data\sub\b.mdb" but not "C:\Data2\c.mdb". The path must be
        ''' passed without a trailing backslash.
        ''' </summary>
        Public Function IsDatabaseLoaded(ByVal path As String) As Boolean
            IsDatabaseLoaded = False

            For i = 0 To UBound(FormStates)

                If FormStates(i).Loaded Then

                    ' The extension is appended directly after the name, so it is expected to
                    ' carry its own leading dot.
                    Dim NOMEDB = Trim(FormStates(i).Databasepath) & "\" & Trim(FormStates(i).DatabaseName) & Trim(FormStates(i).DatabaseExtension)

                    ' Appending "\" to path keeps a sibling folder that shares the prefix from
                    ' matching.
                    If NOMEDB.ToUpper.StartsWith(path.ToUpper & "\") Then
                        IsDatabaseLoaded = True
                        Exit For
                    End If

                End If
            Next

        End Function

        ''' <summary>
        ''' Checks whether any loaded slot refers to the same file as path, using IsSameDatabaseFile
        ''' on upper-cased copies so the comparison ignores case.
        ''' </summary>
        Public Function IsDatabaseFileLoaded(ByVal path As String) As Boolean
            IsDatabaseFileLoaded = False

            Dim gg As String = path

            For i = 0 To UBound(FormStates)

                If FormStates(i).Loaded Then

                    Dim NOMEDB = Trim(FormStates(i).Databasepath) & "\" & Trim(FormStates(i).DatabaseName) & Trim(FormStates(i).DatabaseExtension.Trim)

                    If IsSameDatabaseFile(UCase(NOMEDB), UCase(gg)) Then
                        IsDatabaseFileLoaded = True
                        Exit For
                    End If

                End If
            Next


        End Function

        ''' <summary>
        ''' Directory and base name are compared as plain strings with no normalisation. A relative
        ''' path, a different separator or a trailing space in either path therefore does not match.
        ''' </summary>
        Public Function IsSameDatabaseFile(ByVal path1 As String, ByVal path2 As String) As Boolean
            IsSameDatabaseFile = False

            If System.IO.Path.GetDirectoryName(path1) = System.IO.Path.GetDirectoryName(path2) And
               System.IO.Path.GetFileNameWithoutExtension(path1) = System.IO.Path.GetFileNameWithoutExtension(path2) Then

                ' The first three characters include the dot, so ".mdb" and ".mdx" match on ".md".
                ' The comparison is case-sensitive, which is why callers upper-case both paths. An
                ' extension shorter than three characters is compared whole.
                If Left(System.IO.Path.GetExtension(path1), 3) = Left(System.IO.Path.GetExtension(path2), 3) Then
                    IsSameDatabaseFile = True
                End If
            End If
        End Function

        ''' <summary>
        ''' Counts loaded slots whose controller's PageKey equals the active page key. The active
        ''' key is fetched again for every loaded slot.
        ''' </summary>
        Public Function CountMatchingPages() As Integer
            CountMatchingPages = 0

            For i As Short = 0 To UBound(FormStates)
                If FormStates(i).Loaded Then
                    If ItemControllers(i).PageKey = ActiveWindowProvider.GetActivePageKey() Then
                        CountMatchingPages = CountMatchingPages + 1
                    End If
                End If
            Next i

        End Function

        ''' <summary>
        ''' Counts loaded slots that have a controller which is not offline. Slots without a
        ''' controller, or with ItemControllers still Nothing, are not counted. A non-zero result is
        ''' what lets ActivateWindowByIndex search docked tabs and child forms.
        ''' </summary>
        Public Function CountPendingPages() As Integer
            CountPendingPages = 0

            For i As Short = 0 To UBound(FormStates)
                If FormStates(i).Loaded Then

                    If ItemControllers IsNot Nothing Then
                        If ItemControllers.Length > i Then
                            If Not ItemControllers(i).IsOffline Then
                                CountPendingPages = CountPendingPages + 1
                            End If
                        End If
                    End If
                End If
            Next i

        End Function

        ''' <summary>
        ''' Counts loaded slots. When none are loaded it hides the sampling-rate label, but it never
        ''' shows the label again.
        ''' </summary>
        Public Function CountLoadedDatabases() As Integer
            CountLoadedDatabases = 0

            For i As Short = 0 To UBound(FormStates)
                If FormStates(i).Loaded Then
                    CountLoadedDatabases = CountLoadedDatabases + 1
                End If
            Next i

            If CountLoadedDatabases = 0 Then
                AppContext.AppContext.MainForm.SBL_SAMPLINGRATE.Visible = False
            End If

        End Function

        ''' <summary>
        ''' Returns True once a window with index dbindex has been activated. Docked tabs or child
        ''' forms are searched only while some loaded slot is online, and fixed screens are searched
        ''' whenever that did not succeed. If dbindex is already current, it returns True without
        ''' calling Activate or deactivating anything.
        ''' </summary>
        Public Function ActivateWindowByIndex(ByVal dbindex As Integer) As Boolean
            ActivateWindowByIndex = False

            If CountPendingPages() > 0 Then

                If currentActivePageNO = dbindex Then
                    Return True
                End If

                ' When DockedTabsMode is 1 and the slot is a real child, windows are looked up as
                ' docked document tabs. Otherwise they are looked up as child forms.
                If DockedTabsMode = 1 And FormStates(dbindex).RealChild Then

                    ' The loops do not stop after a match, so every non-matching document tab in
                    ' every container is deactivated in the same pass.
                    For Each DockContainerItem In TabContainers

                        For Each bar As DevComponents.DotNetBar.Bar In DockContainerItem.GetBarManager().Bars
                            If bar.DockSide = DevComponents.DotNetBar.eDockSide.Document Then

                                For Each button As DevComponents.DotNetBar.BaseItem In bar.Items

                                    Dim i As Integer
                                    Dim WAS As ScreenContent = CType(CType(button, DevComponents.DotNetBar.DockContainerItem).Control, ScreenContent)

                                    i = WAS.GetwindowIndex()

                                    If dbindex = i Then
                                        currentActivePageNO = dbindex

                                        ItemControllers(currentActivePageNO).Activate() 'Modulo della classe padre! fondamentale per il corretto funzionamento!

                                        ' Selects the page tab keyed by the window's PageKey, but
                                        ' only when that key is non-empty and differs from the
                                        ' active page key.
                                        If ActiveWindowProvider.GetActivePageKey() <> ItemControllers(currentActivePageNO).PageKey And ItemControllers(currentActivePageNO).PageKey <> "" Then
                                            AppContext.AppContext.MainForm.PagesTabStrip.SelectedTab = AppContext.AppContext.MainForm.PagesTabStrip.Tabs(ItemControllers(currentActivePageNO).PageKey)
                                        End If

                                        ActivateWindowByIndex = True
                                    Else
                                        CloseWindowByIndex(i)
                                    End If
                                Next
                            End If

                        Next

                    Next
                Else


                    For Each Aform In AppContext.AppContext.ChildForms

                        If Aform IsNot Nothing Then

                            Dim fss As Integer = 0

                            ' The cast target follows the style in use, so child forms must all be
                            ' of the native type or all of the metro type.
                            If Not ActiveWindowProvider.IsMetroStyle Then
                                fss = CType(Aform, ChildForm_NATIVE).GetwindowIndex()
                            Else
                                fss = CType(Aform, ChildForm_METRO).GetwindowIndex()
                            End If

                            If dbindex = fss Then
                                Try
                                    If Not ActiveWindowProvider.IsMetroStyle Then
                                        CType(Aform, ChildForm_NATIVE).Select()
                                        ' Select and BringToFront apply to every matched form, but
                                        ' Focus applies only to real-child slots.
                                        If FormStates(dbindex).RealChild Then CType(Aform, ChildForm_NATIVE).Focus()

                                        CType(Aform, ChildForm_NATIVE).BringToFront()
                                    Else
                                        CType(Aform, ChildForm_METRO).Select()
                                        If FormStates(dbindex).RealChild Then CType(Aform, ChildForm_METRO).Focus()

                                        CType(Aform, ChildForm_METRO).BringToFront()
                                    End If

                                    currentActivePageNO = dbindex

                                    ItemControllers(currentActivePageNO).Activate() 'Modulo della classe padre! fondamentale per il corretto funzionamento!

                                    ActivateWindowByIndex = True
                                Catch ex As Exception
                                    SuperDebugPrint(ex.Message)
                                End Try

                                ' The search stops at the first matching form, even if activating
                                ' it threw.
                                Exit For


                            End If

                        End If
                    Next

                    ' Deactivates every child form except currentActivePageNO. If no form matched,
                    ' that still holds the previous index. Example: with 2 active and 5 not found,
                    ' forms 0, 1, 3 and so on are deactivated and 2 stays active.
                    If Not ActiveWindowProvider.IsMetroStyle Then
                        For Each Aform As ChildForm_NATIVE In AppContext.AppContext.ChildForms
                            If Aform Is Nothing Then
                                Continue For
                            End If
                            Dim bbcMe As Integer = Aform.GetwindowIndex()
                            If currentActivePageNO = bbcMe Then Continue For

                            CloseWindowByIndex(bbcMe)
                        Next
                    Else
                        For Each Aform As ChildForm_METRO In AppContext.AppContext.ChildForms
                            If Aform Is Nothing Then
                                Continue For
                            End If
                            Dim bbcMe As Integer = Aform.GetwindowIndex()
                            If currentActivePageNO = bbcMe Then Continue For

                            CloseWindowByIndex(bbcMe)
                        Next
                    End If

                End If
            End If

            ' Also reached when no slot is online, so fixed screens can still be activated then.
            ' Non-matching fixed screens are deactivated in the same pass.
            If Not ActivateWindowByIndex Then
                For Each bar As DevComponents.DotNetBar.Bar In FixedScreensContainer.GetBarManager().Bars
                    If bar.DockSide = DevComponents.DotNetBar.eDockSide.Document Then
                        For Each button As DevComponents.DotNetBar.BaseItem In bar.Items
                            Dim WAS As ScreenContent = CType(CType(button, DevComponents.DotNetBar.DockContainerItem).Control, ScreenContent)
                            Dim i As Integer = WAS.GetwindowIndex()
                            If dbindex = i Then
                                currentActivePageNO = dbindex

                                ItemControllers(currentActivePageNO).Activate() 'Modulo della classe padre! fondamentale per il corretto funzionamento!

                                ' Expands the fixed-screens splitter so the activated screen is
                                ' visible.
                                If Not AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded Then AppContext.AppContext.MainForm.FixedScreensExpandableSplitter.Expanded = True

                                ActivateWindowByIndex = True
                            Else
                                CloseWindowByIndex(i)
                            End If
                        Next
                    End If
                Next

            End If

        End Function

        ''' <summary>
        ''' Only calls Deactivate on the slot's controller. It does not close or dispose any form
        ''' and does not change currentActivePageNO, and negative indexes are ignored.
        ''' </summary>
        Public Sub CloseWindowByIndex(ByVal indexW As Integer)
            'mi server per non settare la variabile globale e non creare confusione
            If indexW < 0 Then Exit Sub

            ItemControllers(indexW).Deactivate() 'Modulo della classe padre! fondamentale per il corretto funzionamento!
        End Sub

        ''' <summary>
        ''' Returns -1 when no slot is loaded. Otherwise a negative current index is replaced by 0
        ''' and stored, so before any activation it reports and keeps slot 0.
        ''' </summary>
        Public Function GetActiveWindowIndex() As Integer
            If CountLoadedDatabases() > 0 Then
                If currentActivePageNO < 0 Then currentActivePageNO = 0
                Return currentActivePageNO
            Else
                Return -1
            End If
        End Function

    End Module
End Namespace
