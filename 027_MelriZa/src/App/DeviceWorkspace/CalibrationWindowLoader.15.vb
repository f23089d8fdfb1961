' Helpers for loading device-workspace windows and resolving what they refer to, all working
' through shared state in ApplicationState, MainForm and DeviceTable. Startup checks reset the
' display and commands, then may offer to stop active debug logging, tracing or recording. Lookups
' find tab pages by key and tab indexes by name, and one helper rewrites a device file path
' relative to the project root. Other helpers read saved window bounds from a .WDB database or
' XML, and read compress and loggable flags from a device file. LoadCalibrationInfo resolves the
' device named in a calibration dataset into ApplicationState.FormStates(index), offering to add
' the device when it is unknown.
Imports System.IO
Imports CalneZa
Imports TalvaLor, DorroLio
Imports MelriZa

Namespace App.DeviceWorkspace
    Partial Module CalibrationWindowLoader

        ''' <summary>
        ''' Resets the export workspace, active window, selection and command visibility before any
        ''' prompt appears; the three debug prompts are independent, so up to three may be shown one
        ''' after another.
        ''' </summary>
        Public Sub RunStartupChecks(ByVal b As Integer)
            PostLoadHandler.BuildExportWorkspace()
            DisplayMode.ResetActiveWindow()
            DisplayMode.SetSelectionActive(False)
            ResetUpdateStateIfIdle()
            UpdateCommandVisibility()

            ' Each prompt is shown only when its flag is set, IsLayoutLocked is True and the
            ' matching GetOptionFlag entry is 0. The entries checked are 0, 1 and 4, and the first
            ' two prompts share message 200.
            If DebugFlags.IsLoggingActive Then
                If IsLayoutLocked And DebugFlags.GetOptionFlag(0) = 0 Then
                    ' args(-1) is an empty String array, so the message takes no substitution
                    ' arguments.
                    Dim args(-1) As String
                    If MessageBoxHelper.xMsgBox(MainForm.MainForm, MainForm.LanguageData, MainForm.CommonMenu, ApplicationState.OperatorName, MsgBoxStyle.YesNo, 200, args) = MsgBoxResult.Yes Then
                        DebugFlags.StopLogging()
                    End If
                End If
            End If

            If DebugFlags.IsTracingActive Then
                If IsLayoutLocked And DebugFlags.GetOptionFlag(1) = 0 Then
                    Dim args(-1) As String
                    If MessageBoxHelper.xMsgBox(MainForm.MainForm, MainForm.LanguageData, MainForm.CommonMenu, ApplicationState.OperatorName, MsgBoxStyle.YesNo, 200, args) = MsgBoxResult.Yes Then
                        DebugFlags.StopTracing()
                    End If
                End If
            End If

            If DebugFlags.IsRecordingActive Then
                If IsLayoutLocked And DebugFlags.GetOptionFlag(4) = 0 Then
                    Dim args(-1) As String
                    If MessageBoxHelper.xMsgBox(MainForm.MainForm, MainForm.LanguageData, MainForm.CommonMenu, ApplicationState.OperatorName, MsgBoxStyle.YesNo, 202, args) = MsgBoxResult.Yes Then
                        DebugFlags.StopRecording()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Linear scan of ApplicationState.TabContainers; the first container whose PageKey equals
        ''' the key is returned, and Nothing when none matches, so callers must test for Nothing.
        ''' </summary>
        Public Function FindPageByKey(ByVal nomeSectionPage As String) As UserControlTabContainer

            For Each rec As UserControlTabContainer In ApplicationState.TabContainers
                If rec.PageKey = nomeSectionPage Then
                    Return rec
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Example with root C:\Proj and input c:\proj\Eng.SUS\Eng.WIN\Eng.CWD\Map.dat:
        ''' upper-casing and dropping the extension give C:\PROJ\ENG.SUS\ENG.WIN\ENG.CWD\MAP, and
        ''' removing the root and the edge backslashes gives ENG.SUS\ENG.WIN\ENG.CWD\MAP. The .WIN
        ''' and .CWD patterns are then built from the last name, here MAP.WIN\ and MAP.CWD\. A path
        ''' outside the root comes back upper-cased, with its extension dropped.
        ''' </summary>
        Public Function NormalizeDevicePath(ByVal z As String) As String
            z = z.ToUpper()
            Dim b As String = System.IO.Path.GetDirectoryName(z)
            Dim p As String = System.IO.Path.GetFileNameWithoutExtension(z)
            z = b + "\" + p

            ' The root must be a strict prefix; a path equal to the root itself is left as the
            ' upper-cased form.
            If z.StartsWith(DisplayMode.GetProjectRootPath().ToUpper()) And z.Length > DisplayMode.GetProjectRootPath().Length Then
                z = z.Substring(DisplayMode.GetProjectRootPath().Length, z.Length - DisplayMode.GetProjectRootPath().Length)
                z = z.Trim(New Char() {"\"c})
                SostituisciStringa(z, ".SUS", "")
                Dim win As String = System.IO.Path.GetFileNameWithoutExtension(z) + ".WIN"
                SostituisciStringa(z, win + "\", "")
                Dim cwd As String = System.IO.Path.GetFileNameWithoutExtension(z) + ".CWD"
                SostituisciStringa(z, cwd + "\", "") 'se utile, rimane l'ultima parte
            End If
            Return z
        End Function

        ''' <summary>
        ''' A non-empty CustomTitle wins; otherwise the factory name of the variable's source is
        ''' used. In VB, a Nothing CustomTitle compares equal to "", so it also falls back.
        ''' </summary>
        Public Function GetDisplayTitle(ByVal winInfo As CtrlWinClass) As String
            If winInfo.CustomTitle <> "" Then
                Return winInfo.CustomTitle
            Else
                Return winInfo.VarAddressAndSize.VarSource.FactoryName
            End If
        End Function

        ''' <summary>
        ''' Tab names are compared after trimming both sides, so " Main " matches "Main". The result
        ''' is 0 both when the first tab matches and when no tab matches.
        ''' </summary>
        Public Function FindTabIndexByName(ByVal tabName As String) As Integer
            For i As Integer = 0 To MainForm.MainForm.PagesTabStrip.Tabs.Count - 1
                Try
                    If Trim(MainForm.MainForm.PagesTabStrip.Tabs(i).Name) = Trim(tabName) Then
                        Return i
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            Next
            Return 0
        End Function

        ''' <summary>
        ''' Keeps the stored level and the progress control in step, and sets StatoDatiModificati so
        ''' the page counts as changed.
        ''' </summary>
        Public Sub SetPageSmoothing(ByVal idFrame As Integer, ByVal level As Integer)
            ApplicationState.FormStates(idFrame).SmoothingLevel = level
            ProgressControl.SetSmoothingLevel(level, idFrame)
            ApplicationState.FormStates(idFrame).StatoDatiModificati = True
        End Sub

        ''' <summary>
        ''' The full path itself is opened as the directory, and the pattern is its last name plus
        ''' the separator. For example, D:\Img\Scan with "_" lists files named Scan_* inside
        ''' D:\Img\Scan. A missing directory makes GetFiles throw, and that exception is not caught
        ''' here.
        ''' </summary>
        Public Function ListMatchingFiles(ByVal digiPathAndName As String, ByVal separatore As String) As List(Of String)
            Dim nomeFile As String
            Dim risultato As New List(Of String)
            Dim info = New System.IO.DirectoryInfo(digiPathAndName)
            Dim lista() As System.IO.FileInfo = info.GetFiles(System.IO.Path.GetFileNameWithoutExtension(digiPathAndName) + separatore + "*")
            For Each singolaImmagine In lista
                ' Only extensions ending in JPEG are skipped, so .jpeg files are left out but .jpg
                ' files are kept.
                If Not System.IO.Path.GetExtension(singolaImmagine.Name).ToUpper.EndsWith("JPEG") Then
                    nomeFile = singolaImmagine.FullName
                    risultato.Add(nomeFile)
                End If
            Next singolaImmagine
            Return risultato
        End Function

        ''' <summary>
        ''' The path is first replaced by the result of GetLastVersionDb. Returns True only when all
        ''' four values were read. On False the ByRef outputs may be untouched or partly set,
        ''' because in the XML branch y can be assigned before a later read fails.
        ''' </summary>
        Public Function TryReadWindowBounds(ByVal z As String, ByRef x As Integer, ByRef y As Integer, ByRef w As Integer, ByRef h As Integer) As Boolean 'percorso reale completo
            Dim ris As Boolean = False
            z = GetLastVersionDb(z)
            Dim dbFlag As Boolean
            If (System.IO.Path.GetExtension(z).ToUpper = ".WDB") Then 'posizione finestra nel db
                Dim tBaseDb As New EFITBaseNET
                If EFIDbOpen(tBaseDb, z, dbFlag, "", False, False) Then
                    tBaseDb.EFIDtbSetActiveTable("WinCfgInfo", 0, False)
                    ' Database values are divided by the MainForm scale factors, and XML values
                    ' are not. For example, Top 300 with ScaleY 15 gives y 20. CInt rounds halves
                    ' to even, so 22.5 becomes 22.
                    y = CInt(CInt(tBaseDb.EFIDtbTableRecordSet("Top")) / MainForm.ScaleY)
                    x = CInt(CInt(tBaseDb.EFIDtbTableRecordSet("Left")) / MainForm.ScaleX)
                    h = CInt(CInt(tBaseDb.EFIDtbTableRecordSet("Height")) / MainForm.ScaleY)
                    w = CInt(CInt(tBaseDb.EFIDtbTableRecordSet("Width")) / MainForm.ScaleX)
                    ris = True
                End If
                ' Disposed on both the open and the failed-open path.
                tBaseDb.Dispose()
            Else
                Dim ds As New DataSet
                Try
                    ds.ReadXml(z)
                    y = CInt(ds.Tables("Main").Rows(0)("Top"))
                    x = CInt(ds.Tables("Main").Rows(0)("Left"))
                    h = CInt(ds.Tables("Main").Rows(0)("Height"))
                    w = CInt(ds.Tables("Main").Rows(0)("Width"))
                    ris = True
                Catch ex As Exception

                End Try
                ds.Dispose()
            End If
            Return ris
        End Function

        ''' <summary>
        ''' Returns False when the stream was created and True when the constructor threw. On
        ''' failure fs keeps whatever value the caller passed in; on success the caller owns the new
        ''' stream and must dispose it.
        ''' </summary>
        Private Function TryOpenFile(ByVal z As String, ByRef fs As FileStream, _
                                ByVal fm As System.IO.FileMode, _
                                ByVal access As System.IO.FileAccess) As Boolean
            Try
                fs = New FileStream(z, fm, access)
                Return False
            Catch ex As Exception
                SuperDebugPrint("catch: " + ex.Message)
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Takes only the first row of the first table, in the order CalibrationValues, CurvES,
        ''' Maps, that yields a non-empty DeviceName, and records the list type as 103, 104 or 105.
        ''' If no table gives a name, ch and d stay -1, descr is "", Calibration1BasedIndex becomes
        ''' 1, and the list type is 0. The function still returns True in that case.
        ''' </summary>
        Public Function LoadCalibrationInfo(ByVal ds As DataSet, ByVal index As Integer) As Boolean
            Dim ch As Integer = -1
            Dim d As Integer = -1
            Dim devname As String = ""
            Dim descr As String = ""
            Dim calibrationnumber As Integer
            Dim indexcategory As Integer
            Dim indexlist As Integer
            Dim tablename As String = ""
            If devname = "" Then
                For Each dr As DataRow In ds.Tables("CalibrationValues").Rows
                    devname = CStr(dr("DeviceName"))
                    descr = CStr(dr("Descriptor"))
                    calibrationnumber = CInt(dr("CalibrationNumber"))
                    indexcategory = CInt(dr("Category"))
                    indexlist = 103
                    tablename = "CalibrationValues"
                    Exit For
                Next
            End If
            If devname = "" Then
                For Each dr As DataRow In ds.Tables("CalibrationCurves").Rows
                    devname = CStr(dr("DeviceName"))
                    descr = CStr(dr("Descriptor"))
                    calibrationnumber = CInt(dr("CalibrationNumber"))
                    indexcategory = CInt(dr("Category"))
                    indexlist = 104
                    tablename = "CalibrationCurves"
                    Exit For
                Next
            End If
            If devname = "" Then
                For Each dr As DataRow In ds.Tables("CalibrationMaps").Rows
                    devname = CStr(dr("DeviceName"))
                    descr = CStr(dr("Descriptor"))
                    calibrationnumber = CInt(dr("CalibrationNumber"))
                    indexcategory = CInt(dr("Category"))
                    indexlist = 105
                    tablename = "CalibrationMaps"
                    Exit For
                Next
            End If

            If Trim(devname) <> "" Then
                ' Exact match on DeviceName in the Devices table; the matching row index becomes
                ' ch.
                For i = 0 To MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows.Count - 1
                    If CStr(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(i)("DeviceName")) = devname Then
                        ' An Unsupported device shows message 147 with its name, and the window is
                        ' marked not to load.
                        If CBool(MainForm.DeviceTable.DevicesDataSet.Tables("Devices").Rows(i)("Unsupported")) Then
                            Dim args(0) As String
                            args(0) = devname
                            MessageBoxHelper.xMsgBox(MainForm.MainForm, MainForm.LanguageData, MainForm.CommonMenu, ApplicationState.OperatorName, MsgBoxStyle.OkOnly, 147, args)
                            ApplicationState.FormStates(index).StatoDatiModificati = False
                            ApplicationState.FormStates(index).Loaded = False 'non caricare questa finestra
                            Return False
                        End If
                        ch = i
                        Exit For
                    End If
                Next
                ' An unknown device leads to a Yes/No prompt, message 18. No marks the window not
                ' to load. Yes clears the new-device fields of DtbEditContext, fills in this
                ' calibration's descriptor, number, category and list name, and opens the device
                ' channel dialog.
                If ch = -1 Then
                    Dim args(0) As String
                    args(0) = devname
                    If MessageBoxHelper.xMsgBox(MainForm.MainForm, MainForm.LanguageData, MainForm.CommonMenu, ApplicationState.OperatorName, MsgBoxStyle.YesNo, 18, args) = MsgBoxResult.Yes Then
                        ApplicationState.DtbEditContext.NewDevice_DeviceFilter = ""
                        ApplicationState.DtbEditContext.NewDevice_RestFilter = 0
                        ApplicationState.DtbEditContext.NewDevice_hTabelle = ""
                        ApplicationState.DtbEditContext.NewDevice_iIndex_0_Based = 0
                        ApplicationState.DtbEditContext.NewDevice_Descriptor = ""
                        ApplicationState.DtbEditContext.NewDevice_SelectedDevice = ""
                        ApplicationState.DtbEditContext.NewDevice_BaseDescription = ""
                        ApplicationState.DtbEditContext.GkKiUt9DI8 = 0
                        ApplicationState.DtbEditContext.cULirHBirC = 0

                        ApplicationState.DtbEditContext.NewDevice_MainDevice = False
                        ApplicationState.DtbEditContext.NewDevice_Abort = True

                        ApplicationState.DtbEditContext.NewDevice_Descriptor_TabellaImmagine = descr
                        ApplicationState.DtbEditContext.NewDevice_NextIndex_0BasedForMultipleSameNameCalibration = calibrationnumber
                        ApplicationState.DtbEditContext.NewDevice_RestCategory = indexcategory
                        ApplicationState.DtbEditContext.NewDevice_ListName = tablename
                        ApplicationState.DtbEditContext.NewDevice_NeedToBePrepared = False

                        ' MainForm.n2YmKHqdGs is set to True while the modal dialog runs, and its
                        ' earlier value is restored after ShowDialog returns.
                        Dim bModal_MDI As Boolean = MainForm.n2YmKHqdGs
                        MainForm.n2YmKHqdGs = True
                        ' The window index is published before the dialog opens, so it is in place
                        ' while the dialog runs.
                        ApplicationState.DeviceChannelWindowIndex = index
                        frmDeviceChannel.ShowDialog(frmMDI)
                        MainForm.n2YmKHqdGs = bModal_MDI

                        ' An empty NewDevice_SelectedDevice after the dialog is taken as no device added; the
                        ' window is then marked not to load.
                        If ApplicationState.DtbEditContext.NewDevice_SelectedDevice = "" Then
                            ApplicationState.FormStates(index).StatoDatiModificati = False
                            ApplicationState.FormStates(index).Loaded = False 'non caricare questa finestra
                            Return False
                        Else
                            ' After a device is added, the name and row come from the dialog's
                            ' output, ch from GkKiUt9DI8, not from the earlier table scan.
                            ApplicationState.DtbEditContext.NewDevice_hTabelle = ""
                            ApplicationState.DtbEditContext.NewDevice_iIndex_0_Based = 0
                            devname = ApplicationState.DtbEditContext.NewDevice_SelectedDevice
                            ch = ApplicationState.DtbEditContext.GkKiUt9DI8
                        End If
                    Else
                        ApplicationState.FormStates(index).StatoDatiModificati = False
                        ApplicationState.FormStates(index).Loaded = False 'non caricare questa finestra
                        Return False
                    End If
                Else
                End If
            End If
            ' Maps the base row to its main device index d, then to the complete file name. For
            ' example, C:\Dev\Engine2.dev gives the short name Engine2.
            If ch >= 0 Then
                Dim db$ = MainForm.DeviceTable.GetDevice_PathAndBaseName(ch)
                d = MainForm.DeviceTable.GetDevice_MainIndex(db)
                Dim nc$ = MainForm.DeviceTable.GetDevice_PathAndCompleteName(d)
                Dim ncn As String = System.IO.Path.GetFileNameWithoutExtension(nc)
                ApplicationState.FormStates(index).Base.DeviceShortName_base = devname
                ApplicationState.FormStates(index).Base.DeviceShortName_full = ncn
                ApplicationState.FormStates(index).Base.DeviceCompleFileName_full = nc
            End If


            ApplicationState.FormStates(index).Base.IndiceDevice_Base = ch
            ApplicationState.FormStates(index).Base.IndiceDevice_full = d
            ApplicationState.FormStates(index).Base.Descriptor = descr
            ' CalibrationNumber from the dataset is zero-based; a stored 2 becomes 3 here.
            ApplicationState.FormStates(index).Base.Calibration1BasedIndex = calibrationnumber + 1
            ApplicationState.FormStates(index).Base.DescriptorCategory = indexcategory
            ApplicationState.FormStates(index).CalibrationListType = indexlist
            Return True
        End Function

        ''' <summary>
        ''' Both outputs start False, so they are False on every failure path. An empty name or a
        ''' lone backslash returns False at once.
        ''' </summary>
        Public Function TryReadFlags(ByVal filename As String, ByRef isCompress As Boolean, ByRef isLoggable As Boolean) As Boolean
            Dim risultato As Boolean = True
            isCompress = False
            isLoggable = False
            If filename = "" Or filename = "\" Then
                risultato = False
                Return risultato
            End If
            Dim e = System.IO.Path.GetExtension(filename)
            Select Case (e.ToUpper)
                Case ".XML"
                    Dim ds As New DataSet
                    ' For .XML the result stays True even when ReadDeviceXml fails or Loggable is
                    ' missing; only the flags show what was read.
                    If ReadDeviceXml(filename, ds, isCompress) Then
                        Try
                            isLoggable = CBool(ds.Tables("Main").Rows(0)("Loggable"))
                        Catch
                        End Try
                    End If
                    ds.Dispose()
                Case Else
                    Try
                        ' FileShare.ReadWrite lets the file be read while another process has it
                        ' open for writing.
                        Using fs As New FileStream(filename, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
                            Dim posizione As Integer = 38
                            If posizione < fs.Length Then
                                fs.Position = posizione
                                ' The byte at offset 38 is read as an ASCII digit: '1' gives True,
                                ' '0' gives False, and a non-digit character makes Val return 0,
                                ' so it gives False. Any other digit, such as '2', gives True.
                                isCompress = CBool(CByte(Val(Chr(fs.ReadByte()))))
                            Else
                                risultato = False 'errore di lettura
                            End If
                            posizione = 42
                            ' A file shorter than 43 bytes returns False. With 40 bytes,
                            ' isCompress is still set from offset 38, but isLoggable stays False.
                            If posizione < fs.Length Then
                                fs.Position = posizione
                                isLoggable = CBool(CByte(Val(Chr(fs.ReadByte()))))
                            Else
                                risultato = False 'errore di lettura
                            End If
                        End Using
                    Catch ex As Exception
                        SuperDebugPrint("catch: " + ex.Message)
                        risultato = False
                    End Try
            End Select
            Return risultato
        End Function

        Public Sub OnSplitterExpandedChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.ExpandedChangeEventArgs)
            ' The splitter state is saved only when ProgressControl.FormLoaded is set.
            If ProgressControl.FormLoaded Then
                ' The new expanded value is turned into text through BoolToInt01 and CStr, then
                ' stored under FixedScreensExpandableSplitter / Expanded, and the tab pages are
                ' laid out again for the new splitter state.
                MainForm.DeviceTable.Salva_Settaggi(MainForm.Y8SmHNurRH, CommModes.c7j5Gt2hrA, "FixedScreensExpandableSplitter", "Expanded", CStr(MathModule.BoolToInt01(e.NewExpandedValue)).Trim, False, False)
                ProgressControl.LayoutTabPages()
            End If
        End Sub

    End Module

End Namespace
