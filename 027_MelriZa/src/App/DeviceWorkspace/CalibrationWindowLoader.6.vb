' Keeps the main MDI form's learn and engine buttons in step with the open windows, and saves a
' window's database. The windows live in parallel state: index j of WindowObjArr and DibWindows,
' and the windowindex of each control in FMDib, all refer to the same window. FindLearnDatabase
' stores the chosen learn database in FirstLabel, and UpdateLearnCheckBox reads it, so it must run
' first for the button to match the current windows. UpdateEngineCheckBox does the same from
' EngineDatabasePath. SaveWindowDatabase can copy the database to a new folder or name through
' user prompts, then passes the final path to an overload that writes it and refreshes the window.
Imports System.IO
Imports TalvaLor, DorroLio
Imports AppConfig
Imports AppData
Imports Messaging

Namespace App.DeviceWorkspace
    Partial Module CalibrationWindowLoader

#Region "Declarations"

#End Region

#Region "OrasByPassingRepository"

        ''' <summary>
        ''' Scans every loaded window and sets FirstLabel to the database path of a control that is
        ''' communication-enabled and updatable, whose file exists and has a learn table. Exit For
        ''' leaves only the inner loop, so a later loaded window with a match overwrites an earlier
        ''' one: if windows 0 and 3 both match, FirstLabel ends as window 3's path. If nothing
        ''' matches, FirstLabel stays empty.
        ''' </summary>
        Public Sub FindLearnDatabase()
            Dim j As Short
            Dim obj As CtrlWinClass
            Dim VV As String = ""
            Dim Vcoll As String

            ' The previous value is kept so the status texts are cleared only when the chosen
            ' database actually changes.
            Vcoll = FirstLabel
            FirstLabel = ""

            For j = 0 To UBound(ApplicationState.WindowObjArr)
                If ApplicationState.WindowObjArr(j).Loaded Then
                    ' VV is reset for each window and holds the last path checked, so consecutive
                    ' controls sharing one database skip the repeated file and table lookups.
                    VV = ""

                    For Each obj In ApplicationState.FMDib
                        If obj.windowindex = j Then
                            If obj.AbilitatoAllaComunicazione Then
                                If obj.CtrlAggiornabile Then
                                    ' The comparison is trimmed and upper-cased, but FirstLabel
                                    ' stores the path as returned, so a casing difference still
                                    ' counts as a change when it is compared with Vcoll.
                                    If Trim(UCase(obj.DbMisCompleto_get)) <> VV Then
                                        If File.Exists(obj.DbMisCompleto_get) Then
                                            If obj.DbMisCompleto_get <> "" Then
                                                If MainForm.DeviceTable.DtbHaTabellaLearn(obj.DbMisCompleto_get) Then

                                                    FirstLabel = obj.DbMisCompleto_get
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                        ' This is updated even when the file is missing or has no
                                        ' learn table, so a failed path is not retried for the
                                        ' next control that uses it.
                                        VV = Trim(UCase(obj.DbMisCompleto_get))
                                    End If
                                End If
                            End If
                        End If
                    Next

                End If
            Next
            ' Caption and engine status are cleared only when a new non-empty database is chosen;
            ' if the choice becomes empty they keep their old values.
            If FirstLabel <> Vcoll Then

                If Trim(FirstLabel) <> "" Then
                    CaptionText = ""
                    EngineStatus = ""
                End If

            End If

        End Sub

        ''' <summary>
        ''' Publishes to the wait dialog whether any loaded window has a learnable control. When
        ''' none does, the drawing image file and page are reset to empty and zero.
        ''' </summary>
        Public Sub UpdateLearnAvailability()

            Dialogs.WaitDialog.LearnAvailable = HasLearnableControls()

            If Not Dialogs.WaitDialog.LearnAvailable Then

                ImageUpdates.UpdateStatus.DwgImmaginifile = ""
                ImageUpdates.UpdateStatus.DwgImmaginipag = 0

            End If

        End Sub

        ''' <summary>
        ''' Returns True at the first updatable control in a loaded window whose tipo is one of the
        ''' ten listed codes, for example 103. Unlike FindLearnDatabase, it does not check
        ''' AbilitatoAllaComunicazione or the database. No loaded windows, no controls, or only
        ''' other tipo values give False.
        ''' </summary>
        Public Function HasLearnableControls() As Boolean
            '-----------------------------------------------------------------------------------------------
            '               RESTITUISCE TRUE SE LA FINESTRA CONTIENE UN OGGETTO AGGIORNABILE
            '               SENON SI TRATTA DI OGGETTOAGGICABILE O SE NON CI SONO OGGETTI, FALSE
            '-----------------------------------------------------------------------------------------------
            Dim g As Integer
            Dim obj As CtrlWinClass

            For g = 0 To UBound(ApplicationState.WindowObjArr)
                If ApplicationState.WindowObjArr(g).Loaded Then

                    For Each obj In ApplicationState.FMDib
                        If obj.windowindex = g Then
                            If obj.CtrlAggiornabile Then
                                Select Case obj.tipo
                                    Case 2
                                        Return True

                                    Case 4
                                        Return True
                                    Case 5
                                        Return True

                                    Case 6
                                        Return True

                                    Case 11
                                        Return True

                                    Case 13
                                        Return True

                                    Case 103
                                        Return True
                                    Case 104
                                        Return True
                                    Case 105
                                        Return True
                                    Case 110
                                        Return True

                                End Select
                            End If
                        End If
                    Next

                End If
            Next

            Return False

        End Function

        ''' <summary>
        ''' Applies the logo resource as the background, then reloads the task bar from the user
        ''' configuration.
        ''' </summary>
        Public Sub ShowSplashLogo(ByVal Forzato As Boolean)
            ApplyBackground(My.Resources.logo_200_2015)
            MainForm.CaricaTaskBarConConfigurazioneUtente()
        End Sub

        ''' <summary>
        ''' Asks each loaded window's form to refresh its constant captions; the Nothing check skips
        ''' slots flagged as loaded that hold no form object.
        ''' </summary>
        Public Sub RefreshLoadedWindows2()
            Dim j As Short
            For j = 0 To UBound(ApplicationState.WindowObjArr)
                If ApplicationState.WindowObjArr(j).Loaded Then
                    If ApplicationState.DibWindows(j) IsNot Nothing Then
                        ApplicationState.DibWindows(j).Refresh_Constant_Captions()
                    End If

                End If
            Next
        End Sub

        ''' <summary>
        ''' Sets the learn button's text, image and visibility from the learn state of FirstLabel's
        ''' database, so FindLearnDatabase must have set FirstLabel first. The button is hidden when
        ''' there is no active window, no learn database, no learn/F5 display flag, ModAlarm other
        ''' than 1, or an unknown state code.
        ''' </summary>
        Public Sub UpdateLearnCheckBox()

            Dim ExitCode As ULong
            Dim ExitCode2 As ULong
            Dim LearnError As Boolean
            Dim ChangeListen As Boolean

            Dim XmodLearn As Boolean
            Dim TextLEARN As String

            If Not ApplicationState.HasActiveDib Then

                If MainForm.MDIFather.CheckLearn.Visible Then
                    MainForm.MDIFather.CheckLearn.Visible = False
                End If
                Exit Sub
            End If

            If FirstLabel = "" Then

                If MainForm.MDIFather.CheckLearn.Visible Then
                    MainForm.MDIFather.CheckLearn.Visible = False
                End If
                Exit Sub
            End If

            If MainForm.DeviceTable.DtbHaTabellaLearnEEnableLearnPerF5Display(FirstLabel) Then
                If ApplicationState.ModAlarm = 1 Then
                    XmodLearn = False
                    ' ExitCode 1 means learn on and 2 means off. 0 means the default state,
                    ' detailed by ExitCode2 and ChangeListen. Any other value hides the button.
                    ExitCode = LearnTables.LearnReader.DtbIsInLearn(ExitCode2, LearnError, ChangeListen)

                    Select Case ExitCode
                        Case 1

                            TextLEARN = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) & " On"
                            ' The text acts as a cache key: text and image are written only when
                            ' the text differs, so repeated calls in the same state do not
                            ' reassign the image.
                            If MainForm.MDIFather.CheckLearn.Text <> TextLEARN Then
                                MainForm.MDIFather.CheckLearn.Text = TextLEARN
                                MainForm.MDIFather.CheckLearn.Image = My.Resources.Learn_on
                                XmodLearn = True

                            End If

                            If MainForm.MDIFather.CheckLearn.Visible = False Then
                                MainForm.MDIFather.CheckLearn.Visible = True
                                XmodLearn = True
                            End If
                        Case 2
                            TextLEARN = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) & " Off"
                            If MainForm.MDIFather.CheckLearn.Text <> TextLEARN Then
                                MainForm.MDIFather.CheckLearn.Text = TextLEARN
                                MainForm.MDIFather.CheckLearn.Image = My.Resources.Learn_off
                                XmodLearn = True

                            End If
                            If MainForm.MDIFather.CheckLearn.Visible = False Then
                                MainForm.MDIFather.CheckLearn.Visible = True
                                XmodLearn = True
                            End If

                        Case 0

                            ' ChangeListen True gives the undetermined default text. Otherwise
                            ' ExitCode2 = 1 selects default-on and any other value default-off.
                            ' All three default texts share the Learn_default image, so only the
                            ' text tells them apart.
                            If ChangeListen = False Then

                                If ExitCode2 = 1 Then

                                    TextLEARN = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(On)"
                                    If MainForm.MDIFather.CheckLearn.Text <> TextLEARN Then
                                        MainForm.MDIFather.CheckLearn.Text = TextLEARN
                                        MainForm.MDIFather.CheckLearn.Image = My.Resources.Learn_default
                                        XmodLearn = True

                                    End If
                                    If MainForm.MDIFather.CheckLearn.Visible = False Then
                                        MainForm.MDIFather.CheckLearn.Visible = True
                                        XmodLearn = True
                                    End If

                                Else
                                    TextLEARN = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(Off)"
                                    If MainForm.MDIFather.CheckLearn.Text <> TextLEARN Then
                                        MainForm.MDIFather.CheckLearn.Text = TextLEARN
                                        MainForm.MDIFather.CheckLearn.Image = My.Resources.Learn_default
                                        XmodLearn = True

                                    End If
                                    If MainForm.MDIFather.CheckLearn.Visible = False Then
                                        MainForm.MDIFather.CheckLearn.Visible = True
                                        XmodLearn = True
                                    End If
                                End If

                            Else

                                TextLEARN = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_LEARN", Nothing) & " def.(???)"
                                If MainForm.MDIFather.CheckLearn.Text <> TextLEARN Then
                                    MainForm.MDIFather.CheckLearn.Text = TextLEARN
                                    MainForm.MDIFather.CheckLearn.Image = My.Resources.Learn_default
                                    XmodLearn = True

                                End If
                                If MainForm.MDIFather.CheckLearn.Visible = False Then
                                    MainForm.MDIFather.CheckLearn.Visible = True
                                    XmodLearn = True
                                End If
                            End If

                        ' Codes other than 0, 1 and 2, such as 3, hide the button.
                        Case Else

                            If MainForm.MDIFather.CheckLearn.Visible Then
                                MainForm.MDIFather.CheckLearn.Visible = False
                                XmodLearn = True

                            End If

                    End Select

                Else
                    If MainForm.MDIFather.CheckLearn.Visible Then
                        MainForm.MDIFather.CheckLearn.Visible = False
                    End If

                End If
            Else

                If MainForm.MDIFather.CheckLearn.Visible Then
                    MainForm.MDIFather.CheckLearn.Visible = False

                End If

            End If

        End Sub

        ''' <summary>
        ''' Works like UpdateLearnCheckBox for the engine button, using EngineDatabasePath instead
        ''' of FirstLabel. The button is hidden when there is no active window, no engine path, no
        ''' engine on/off support in the database, a reader error, or a code other than 0 or 1.
        ''' </summary>
        Public Sub UpdateEngineCheckBox()
            Dim ExitCode As ULong

            Dim XmodLearn As Boolean
            Dim elseError As Boolean

            If Not ApplicationState.HasActiveDib Then
                If MainForm.MDIFather.Engine.Visible = True Then
                    MainForm.MDIFather.Engine.Visible = False
                End If
                Exit Sub
            End If

            If EngineDatabasePath = "" Then

                If MainForm.MDIFather.Engine.Visible Then
                    MainForm.MDIFather.Engine.Visible = False
                End If
                Exit Sub
            End If

            If MainForm.DeviceTable.DtbHaEngineOnOff(EngineDatabasePath) Then
                Dim Text As String

                XmodLearn = False
                ' Here code 0 selects the On text and Engine_On image and 1 selects Off, the
                ' reverse of the learn button, where 1 means On.
                ExitCode = EngineTables.EngineReader.DtbCercaDefEngine(elseError)
                ' An error flag hides the button whatever code was returned.
                If Not elseError And (ExitCode = 0 Or ExitCode = 1) Then

                    If ExitCode = 0 Then

                        Text = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_ENGINE", Nothing) & " On"
                        If MainForm.MDIFather.Engine.Text <> Text Then
                            MainForm.MDIFather.Engine.Text = Text
                            MainForm.MDIFather.Engine.Image = My.Resources.Engine_On
                            XmodLearn = True

                        End If

                        If MainForm.MDIFather.Engine.Visible = False Then
                            MainForm.MDIFather.Engine.Visible = True
                            XmodLearn = True
                        End If
                    ElseIf ExitCode = 1 Then

                        Text = MainForm.GetLocalizedText(My.Forms.frmMDI.Name, "BUTTON_ENGINE", Nothing) & " Off"
                        If MainForm.MDIFather.Engine.Text <> Text Then
                            MainForm.MDIFather.Engine.Text = Text
                            MainForm.MDIFather.Engine.Image = My.Resources.Engine_Off
                            XmodLearn = True

                        End If
                        If MainForm.MDIFather.Engine.Visible = False Then
                            MainForm.MDIFather.Engine.Visible = True
                            XmodLearn = True
                        End If

                    End If
                Else
                    If MainForm.MDIFather.Engine.Visible Then
                        MainForm.MDIFather.Engine.Visible = False
                        XmodLearn = True
                    End If
                End If
            Else
                If MainForm.MDIFather.Engine.Visible Then
                    MainForm.MDIFather.Engine.Visible = False
                End If
            End If

        End Sub

        ''' <summary>
        ''' Saves window g's database. With modalita, the file is first copied into a new folder
        ''' named by the user. With cloneSaveS, the user picks a save-as name and confirms it. If
        ''' both are set, the save-as step starts from the cloned location. Cancelling a prompt
        ''' exits before the final save.
        ''' </summary>
        Public Sub SaveWindowDatabase(ByVal g As Short, Optional cloneSaveS As Boolean = False, Optional modalita As Boolean = False)

            Dim NomeScelto As String
            Dim NamewinToset As String
            Dim VVStr() As String
            Dim Ris As MsgBoxResult
            Dim Ris2 As MsgBoxResult
            Dim ClosingEvent As Boolean
            Dim fullsave As Boolean
            Dim newform As Boolean

            Dim OrigDir As String
            Dim OrigExt As String
            Dim OrigSName As String
            Dim origPathCompleto As String
            Dim NewDir As String
            Dim NewSName As String
            Dim NewPathCompleto As String

            Dim imageData As Bitmap = Nothing

            ' The cover image is read before any path changes so it can be written with whichever
            ' path is finally saved.
            Dim ImmagineSUmmaryPresent As Boolean = ApplicationState.DibWindows(g).ImmaginediCopertinaPresente(imageData)
            newform = False

            OrigDir = Trim(ApplicationState.WindowObjArr(g).Databasepath)
            OrigSName = Trim(ApplicationState.WindowObjArr(g).DatabaseName)
            OrigExt = Trim(ApplicationState.WindowObjArr(g).DatabaseExtension)

            NewSName = OrigSName
            ' For example, folder D:\W\PUMP.WIN, name PUMP and extension .WDB give
            ' D:\W\PUMP.WIN\PUMP.WDB.
            origPathCompleto = OrigDir & "\" & OrigSName & OrigExt

            ' fullsave stays True only when the original file exists and neither clone branch
            ' runs. It is passed to the overload and decides whether ChangeWindows runs at the
            ' end.
            If File.Exists(origPathCompleto) Then
                fullsave = True

            End If

            If modalita Then

                Dim ext2name As String = ""

                ' The folder extension follows the database extension: .WDB goes with .WIN and
                ' .CDB with .CWD. Any other extension leaves it empty, so the new folder gets no
                ' suffix.
                If OrigExt = ".WDB" Then
                    ext2name = ".WIN"

                ElseIf OrigExt = ".CDB" Then
                    ext2name = ".CWD"

                End If

                'scelta nome finestre esistenti

CloneSave:

                ' Prompt text 0 asks for a name, offering the current one. Only letters, digits,
                ' space, hyphen and underscore are accepted, and the result is trimmed and
                ' upper-cased.
                NomeScelto = Trim(UCase(MessageBoxHelper.VarAll_gene_ListTran(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, 0, New String() {}, OrigSName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", ClosingEvent, False)))

                ' Cancelling here exits with nothing copied.
                If (NomeScelto = "") Or (ClosingEvent) Then Exit Sub

                ' Drops the name plus four characters from the end of the folder path, which
                ' expects it to end in the name and a four-character extension. For D:\W\PUMP.WIN
                ' (13 chars) and PUMP: 13-4-4=5 keeps D:\W\, and choosing VALVE gives
                ' D:\W\VALVE.WIN.
                NewDir = Left(OrigDir, Len(OrigDir) - Len(OrigSName) - 4) & NomeScelto & ext2name

                ' An existing folder is refused with message 17 and the name is asked again,
                ' looping until a free name is given or the prompt is cancelled.
                If Directory.Exists(NewDir) Then
                    MessageBoxHelper.ShowMessage(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, MsgBoxStyle.OkOnly, 17, New String() {})

                    'Scelta ancora non fatta
                    GoTo CloneSave

                Else

                    Directory.CreateDirectory(NewDir)

                    ' From here the Orig variables point at the copy, so the save-as branch and
                    ' the final save both work on the new folder.
                    OrigDir = NewDir
                    OrigSName = NomeScelto
                    NewSName = OrigSName
                    NewPathCompleto = OrigDir & "\" & OrigSName & OrigExt
                    My.Computer.FileSystem.CopyFile(origPathCompleto, NewPathCompleto, True)
                    origPathCompleto = NewPathCompleto

                End If

                fullsave = False

            End If

            If cloneSaveS Then

                'SALVA CON NOME

                Dim ext2name As String = ""

                If OrigExt = ".WDB" Then
                    ext2name = ".WIN"

                ElseIf OrigExt = ".CDB" Then
                    ext2name = ".CWD"

                End If

                ' Prompt text 15 asks for the save-as name, seeded with the current one, and the
                ' answer is trimmed and upper-cased like the clone name.
                NamewinToset = Trim(UCase(MessageBoxHelper.VarAll_gene_ListTran(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, 15, New String() {}, OrigSName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_", ClosingEvent, False)))

                NamewinToset = Trim(NamewinToset)

                If (NamewinToset = "") Or (ClosingEvent) Then Exit Sub

                NewSName = NamewinToset

                VVStr = {NewSName}

                ' Message 143 shows the new name and defaults to No; any answer except Yes
                ' abandons the save.
                Ris = MessageBoxHelper.ShowMessage(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 143, VVStr)

                If Not (Ris = MsgBoxResult.Yes) Then Exit Sub

                ' nome modificato
                If UCase(NewSName) <> UCase(OrigSName) Then

                    ' Rebuilds the folder the same way as the clone branch, using the extension
                    ' length. PUMP plus .WDB is 8 characters, so D:\W\PUMP.WIN becomes D:\W\
                    ' followed by VALVE.WIN.
                    NewDir = Left(OrigDir, Len(OrigDir) - (Len(OrigSName) + Len(OrigExt))) & NewSName & ext2name
                    NewPathCompleto = NewDir & "\" & NewSName & OrigExt

                    ' If the target file already exists, message 25 asks to overwrite it. No
                    ' exits; Yes lets CopyFile replace it.
                    If File.Exists(NewPathCompleto) Then
                        VVStr = {" " & NewPathCompleto}

                        Ris2 = MessageBoxHelper.ShowMessage(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, VVStr)

                        If Ris2 = MsgBoxResult.No Then Exit Sub
                    End If

                    If Not (Directory.Exists(NewDir)) Then
                        Directory.CreateDirectory(NewDir)
                    End If

                    My.Computer.FileSystem.CopyFile(origPathCompleto, NewPathCompleto, True)

                    ' Only the local OrigDir and OrigSName change. The window's stored
                    ' DatabaseName and Databasepath are updated later, and only in the modalita
                    ' case.
                    OrigDir = NewDir
                    OrigSName = NewSName

                Else

                    ' For the same name, an existing file must be confirmed for overwrite. newform
                    ' then makes the end of the method refresh the caption instead of updating
                    ' command visibility.
                    If File.Exists(origPathCompleto) Then
                        VVStr = {" " & Path.GetFileNameWithoutExtension(origPathCompleto)}

                        Ris2 = MessageBoxHelper.ShowMessage(MainForm.MessageDbPath, MainForm.MessageDbName, MainForm.MessageTableName, ApplicationState.LanguageIndex, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, VVStr)

                        If Ris2 = MsgBoxResult.No Then Exit Sub
                    End If

                    newform = True

                End If

                fullsave = False

            End If

            ' The progress bar's range is the window's object count. With zero objects it keeps
            ' its previous settings, but it is still hidden after the save.
            If (ApplicationState.WindowObjArr(g).QuantitaOggettiFinestra > 0) Then
                MainForm.MDIFather.pazienza.Value = 0
                MainForm.MDIFather.pazienza.Maximum = ApplicationState.WindowObjArr(g).QuantitaOggettiFinestra
                MainForm.MDIFather.pazienza.Visible = True
            End If

            ' The path is rebuilt from the possibly retargeted variables; both the cover image and
            ' the overload receive this final path.
            NewPathCompleto = OrigDir & "\" & OrigSName & OrigExt
            If ImmagineSUmmaryPresent Then _
                SaveBitmapAsJpeg(imageData, NewPathCompleto)

            'qui fare salvare display
            SaveWindowDatabase(g, NewPathCompleto, cloneSaveS, fullsave)

            MainForm.MDIFather.pazienza.Visible = False

            ' The window refreshes and its modified flag is cleared only after the overload has
            ' written the data.
            ApplicationState.DibWindows(g).RefreshAfterSave()

            ApplicationState.WindowObjArr(g).StatoDatiModificati = False

            ' newform is set only by a same-name save-as. Otherwise, the clone case rebinds the
            ' window to the copied file before command visibility is updated.
            If newform Then
                ApplicationState.DibWindows(g).RefreshCaption()

            Else
                If modalita Then
                    ApplicationState.WindowObjArr(g).DatabaseName = OrigSName
                    ApplicationState.WindowObjArr(g).Databasepath = OrigDir
                    ApplicationState.DibWindows(g).ChangeWinPath(origPathCompleto)

                End If
                UpdateCommandVisibility()

            End If

            ' The activity state is reset after every completed save. ChangeWindows runs only when
            ' fullsave is False: after a clone, after a save-as, or when the original file did not
            ' exist.
            AppEnvironment.DisplayMode.ResetAttivitaInCorso()

            If Not fullsave Then
                AppEnvironment.DisplayMode.ChangeWindows(True)
            End If

        End Sub

#End Region

    End Module
End Namespace
