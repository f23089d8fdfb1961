' Saves a window's display database in place, as a renamed copy (save-as) or under a confirmed
' name (save-all), and then writes the window's configuration into it. The target path is built
' from the window's form state: directory, name and extension. Each save branch prompts for a
' name, may create a sibling folder and copy the current file into it, and updates the local path
' variables that the exports then use. A screen capture taken first is passed to
' ExportWindowConfig and, when enabled, to ExportDataWindow. Before exporting, the main form's
' progress bar is sized to the window's object count. Afterwards the window is refreshed and its
' title, modified flags and command visibility are updated.
Imports System.IO

Imports CalneZa
Imports MelriZaCommon
Imports DialogService
Imports CalibrationData

Namespace App.DeviceStatus
Partial Module CalibrationTools
    ''' <summary>
    ''' theRTD indexes ItemControllers, FormStates and ControlCache for the window being saved. With
    ''' both flags False the existing file is exported to in place. If both flags are set, the
    ''' save-as copy becomes the source and starting name for the save-all prompt.
    ''' </summary>
    Public Sub OpenOrSaveDatabase(ByVal theRTD As Short,
                             Optional ByVal saveAll As Boolean = False,
                             Optional ByVal saveAs As Boolean = False)

        Dim newPath As String
        ' True only while exporting to the existing file; the save branches clear it, and False at
        ' the end triggers NewSaveRTDBchanges.
        Dim sameDirectory As Boolean
        Dim saveOnSameDatabase As Boolean

        Dim DBdirectory As String
        Dim DBfilename As String

        Dim newDirectory As String
        Dim newFilename As String

        Dim fileName As String

        Dim msgResult As MsgBoxResult

        Dim theIntPic As Bitmap = Nothing

        Dim isSavedCompatibile As Boolean
        Dim isValidName As Boolean

        ' Filled in by ReadInputValue; a True value abandons the whole save.
        Dim forceNoReplace As Boolean
        Dim DBextension As String
        Dim ext As String
        Dim DBnameOnForm As String
        Dim tmp7 As String
        Dim msgResult1 As MsgBoxResult
        Dim DatabasePath As String

        ' theIntPic stays Nothing unless the controller supplies a capture; it is handed unchanged
        ' to both exports.
        isSavedCompatibile = MelriZaCommonModule.ItemControllers(theRTD).TryCaptureScreen(theIntPic)

        saveOnSameDatabase = False
        DBdirectory = Trim(MelriZaCommonModule.FormStates(theRTD).Databasepath)

        DBfilename = Trim(MelriZaCommonModule.FormStates(theRTD).DatabaseName)

        DBextension = Trim(MelriZaCommonModule.FormStates(theRTD).DatabaseExtension)

        DBnameOnForm = DBfilename

        'the Display DB
        fileName = DBdirectory & "\" & DBfilename & DBextension

        ' If the file is missing, sameDirectory keeps its default False, so even a plain save
        ' takes the new-database path at the end.
        If File.Exists(fileName) Then
            sameDirectory = True
        End If

        If (saveAs) Then

            ' Folder marker for the copy; any other extension leaves it empty, so the folder gets
            ' only the new name.
            ext = ""

            If (DBextension = ".WDB") Then
                ext = ".WIN"
            ElseIf (DBextension = ".CDB") Then
                ext = ".CWD"
            End If

            Do

                newFilename = Trim(UCase(MessageBoxHelper.ReadInputValue(AppContext.AppContext.MainForm,
                                                                            AppContext.AppContext.LanguageData,
                                                                            AppContext.AppContext.CommonMenu,
                                                                            MelriZaCommonModule.OperatorName,
                                                                            listOfAvailableFileTypes.displays,
                                                                            New String() {},
                                                                            DBfilename, "", forceNoReplace, False)))

                ' An empty answer or forceNoReplace cancels before anything is copied or exported.
                If (newFilename = "") Or forceNoReplace Then
                    Exit Sub
                End If

                isValidName = FileModule.DisplayContainerNameIsOK(newFilename)

                ' An invalid name shows message 21, and the loop asks again.
                If Not isValidName Then
                    Call MessageBoxHelper.MsgBoxEX(AppContext.AppContext.MainForm,
                                                   AppContext.AppContext.LanguageData,
                                                   AppContext.AppContext.CommonMenu,
                                                   MelriZaCommonModule.OperatorName,
                                                   MsgBoxStyle.OkOnly, 21, New String() {})
                Else

                    ' Drops the current folder name, taken to be the database name plus four
                    ' characters, then appends the new name and marker: C:\DB\PLANT.WIN with PLANT
                    ' and new name LINE2 keeps Left(…, 15-5-4=6) = C:\DB\ and gives
                    ' C:\DB\LINE2.WIN.
                    newDirectory = Left(DBdirectory, Len(DBdirectory) - Len(DBfilename) - 4) & newFilename & ext

                    ' An existing folder is refused with message 17 rather than overwritten, and
                    ' the user is asked again.
                    If Directory.Exists(newDirectory) Then
                        Call MessageBoxHelper.MsgBoxEX(AppContext.AppContext.MainForm,
                                                       AppContext.AppContext.LanguageData,
                                                       AppContext.AppContext.CommonMenu,
                                                       MelriZaCommonModule.OperatorName,
                                                       MsgBoxStyle.OkOnly, 17, New String() {})
                    Else
                        Directory.CreateDirectory(newDirectory)
                        DBdirectory = newDirectory
                        DBnameOnForm = newFilename
                        DBfilename = newFilename

                        newPath = DBdirectory & "\" & DBfilename & DBextension

                        'make a copy with a different name
                        My.Computer.FileSystem.CopyFile(fileName, newPath, True)

                        ' Later steps use the copy, and the title suffix at the end shows this
                        ' path.
                        fileName = newPath

                        Exit Do
                    End If

                End If

            Loop

            ' Marks the target as a new database for the final NewSaveRTDBchanges call.
            sameDirectory = False

        End If

        If (saveAll) Then

            'add mark at the end of the file name, based on the file type.
            tmp7 = ""

            If DBextension = ".WDB" Then
                tmp7 = ".WIN"
            ElseIf DBextension = ".CDB" Then
                tmp7 = ".CWD"
            End If

            ' Repeats until the name is valid; unlike save-as, an invalid name is rejected with no
            ' message.
            While 1

                newFilename = Trim(UCase(MessageBoxHelper.ReadInputValue(AppContext.AppContext.MainForm,
                                                                            AppContext.AppContext.LanguageData,
                                                                            AppContext.AppContext.CommonMenu,
                                                                            MelriZaCommonModule.OperatorName,
                                                                            listOfAvailableFileTypes.fileNameOnly,
                                                                            New String() {},
                                                                            DBfilename, "", forceNoReplace, False)))


                newFilename = Trim(newFilename)

                If newFilename = "" Or forceNoReplace Then Exit Sub

                If FileModule.DisplayContainerNameIsOK(newFilename) Then Exit While
            End While

            DBfilename = newFilename
            ' Message 143 asks the user to confirm the name, with No as the default; any answer
            ' but Yes abandons the save.
            msgResult = MessageBoxHelper.MsgBoxEX(AppContext.AppContext.MainForm,
                                                  AppContext.AppContext.LanguageData,
                                                  AppContext.AppContext.CommonMenu,
                                                  MelriZaCommonModule.OperatorName,
                                                  MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 143, New String() {DBfilename})

            If msgResult <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            ' A changed name means a copy in a sibling folder; the same name means overwriting the
            ' current file.
            If (DBfilename <> DBnameOnForm) Then


                ' Same derivation as save-as, but it subtracts the old name plus the extension
                ' length, which equals the four-character marker for .WDB and .CDB:
                ' C:\DB\PLANT.WIN, PLANT, .WDB gives 15-(5+4)=6 and then C:\DB\LINE2.WIN.
                newDirectory = Left(DBdirectory, Len(DBdirectory) - (Len(DBnameOnForm) + Len(DBextension))) & DBfilename & tmp7
                newPath = newDirectory & "\" & DBfilename & DBextension

                'check if the db has already been saved with the same name
                If (File.Exists(newPath)) Then
                    ' Message 25 asks before overwriting an existing copy; only an explicit No
                    ' stops, and CopyFile then replaces the file.
                    msgResult1 = MessageBoxHelper.MsgBoxEX(AppContext.AppContext.MainForm,
                                                           AppContext.AppContext.LanguageData,
                                                           AppContext.AppContext.CommonMenu,
                                                           MelriZaCommonModule.OperatorName,
                                                           MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, New String() {" " & newPath})

                    'do nothing
                    If msgResult1 = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                'check if the folder has already been created with the same name
                If (Not Directory.Exists(newDirectory)) Then
                    ' An existing folder is reused here, whereas save-as refuses it.
                    Directory.CreateDirectory(newDirectory)
                End If

                My.Computer.FileSystem.CopyFile(fileName, newPath, True)

                ' Only local variables change; the form state's name and path are written back
                ' only by the save-as branch.
                DBdirectory = newDirectory
                DBnameOnForm = DBfilename

            Else

                ' Same name: confirm overwriting the current file, then export into it and clear
                ' Modified at the end.
                If File.Exists(fileName) Then
                    msgResult1 = MessageBoxHelper.MsgBoxEX(AppContext.AppContext.MainForm,
                                                           AppContext.AppContext.LanguageData,
                                                           AppContext.AppContext.CommonMenu,
                                                           MelriZaCommonModule.OperatorName,
                                                           MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25,
                                                           New String() {" " & System.IO.Path.GetFileNameWithoutExtension(fileName)})

                    'do nothing
                    If msgResult1 = MsgBoxResult.No Then
                        Exit Sub
                    End If
                End If

                'save on the same database
                saveOnSameDatabase = True

            End If

            sameDirectory = False

        End If

        ' The progress bar is shown only when the window has objects, and its maximum is the
        ' object count.
        ' The object count as the editor left it (its adds and deletes keep only the control list).
        If MelriZaCommonModule.ControlCache.ContainsKey(theRTD) Then MelriZaCommonModule.FormStates(theRTD).QuantitaOggettiFinestra = CShort(MelriZaCommonModule.ControlCache(theRTD).Count)
        ' With zero objects the bar is never shown, but it is still hidden after the export.
        If (MelriZaCommonModule.FormStates(theRTD).QuantitaOggettiFinestra > 0) Then

            AppContext.AppContext.MainForm.pazienza.Value = 0
            AppContext.AppContext.MainForm.pazienza.Maximum = MelriZaCommonModule.FormStates(theRTD).QuantitaOggettiFinestra
            AppContext.AppContext.MainForm.pazienza.Visible = True

        End If

        ' After a save-all with a new name this points into the new folder; otherwise it is the
        ' current or save-as file.
        DatabasePath = DBdirectory & "\" & DBfilename & DBextension
        ' The configuration export always runs; the data-window export runs only when AppContext
        ' enables it.
        ExportWindowConfig(theRTD, DatabasePath, saveAll, theIntPic, sameDirectory)
        If AppContext.AppContext.ExportDataWindowEnabled Then
            ExportDataWindow(theRTD, DatabasePath, saveAll, theIntPic, sameDirectory)
        End If

        AppContext.AppContext.MainForm.pazienza.Visible = False

        MelriZaCommonModule.ItemControllers(theRTD).RefreshWindow()

        MelriZaCommonModule.ItemControllers(theRTD).ContentEnabled = True

        ' Only an in-place save-all clears Modified; the other cases refresh command visibility
        ' instead.
        If saveOnSameDatabase Then
            MelriZaCommonModule.ItemControllers(theRTD).Modified = False
        Else
            If (saveAs = True) Then
                MelriZaCommonModule.FormStates(theRTD).DatabaseName = DBfilename
                MelriZaCommonModule.FormStates(theRTD).Databasepath = DBdirectory
                ' Here fileName is the path of the copied database, so the title names the new
                ' file.
                MelriZaCommonModule.ItemControllers(theRTD).SetTitleSuffix(fileName)
            End If
            UpdateCommandVisibility()
        End If

        ActiveWindowProvider.SetModified()

        ' Runs after any save-as or save-all, and after a plain save when the database file did
        ' not exist.
        If (sameDirectory = False) Then
            ActiveWindowProvider.NewSaveRTDBchanges(True)
        End If

    End Sub

End Module
End Namespace
