Imports System.IO
Imports GallaNor
Imports AppState
Imports Calibration.Comparison
Imports Calibration.Utilities
Imports CalibrationEditor
Imports CalibrationFiles
Imports CalibrationWorkspace
Imports FileChangeNotifier
Imports Localization
Imports MessageDisplay

Namespace App.Calibration
Partial Module CalibrationGridHelper

    Public Sub SaveCalibrationFile(ByVal owner As Form, ByVal calibIndex As Integer, ByVal isBatchSave As Boolean, ByRef saved As Boolean)
        Dim fileNameNoExt As String = ""
        Dim defaultExt As String = ""
        Dim dialogTitle As String = ""
        Dim fileFilter As String = ""

        saved = False


        Select Case CalibrationGlobals.Calibrations(calibIndex).Requested_Calibration_Type
            Case 1
                defaultExt = ".TAB"
                fileFilter = "Main calib. file (*.TAB)|*.TAB"
                If CalibrationLoader.XmlFormatsEnabled Then fileFilter &= "|XML Main calib. file (*.TABX)|*.TABX"
            Case 3
                defaultExt = ".ECF"
                fileFilter = "Setup calib. file (*.ECF)|*.ECF"
                If CalibrationLoader.XmlFormatsEnabled Then fileFilter &= "|XML Setup calib. file (*.ECFX)|*.ECFX"
            Case 2
                defaultExt = ".LRN"
                fileFilter = "Learn calib. file (*.LRN)|*.LRN"
                If CalibrationLoader.XmlFormatsEnabled Then fileFilter &= "|XML Learn calib. file (*.LRNX)|*.LRNX"
        End Select
        fileFilter &= CalneZa.ECTConst.filtroAltreCalibrazioniBin


        If CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.ElfOriented Then
            fileFilter &= CalneZa.ECTConst.filtroAltreCalibrazioniSxx_Save1
            fileFilter &= CalneZa.ECTConst.filtroAltreCalibrazioniSxx_Save2
        End If

        Dim savedExt As String = ApplicationModule.SharedData.Carica_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.ApplicationKey, "Editor", "DefaultSaveEXT" & CStr(CalibrationGlobals.Calibrations(calibIndex).Requested_Calibration_Type).Trim, False)
        If savedExt <> "" Then
            If fileFilter.Contains(savedExt) Then
                defaultExt = savedExt
            End If
        End If

        dialogTitle = LanguageStrings.GetText("SAVE_XCALIBRATION_TITLE", "STANDARD_SAVE")


        Do
            MainWindow.GetSaveDialog().InitialDirectory = CalibrationGlobals.Calibrations(calibIndex).DIRTROVATA_EDITOR
            MainWindow.GetSaveDialog().Title = dialogTitle
            MainWindow.GetSaveDialog().Filter = fileFilter
            MainWindow.GetSaveDialog().DefaultExt = defaultExt


            If (defaultExt <> "") Then
                Dim filterParts() As String = Split(fileFilter, "|")
                Dim filterCount As Integer = filterParts.Length
                For index As Integer = 0 To filterCount Step 1
                    If (filterParts(index).ToUpper.Contains(defaultExt.ToUpper)) Then
                        Try
                            MainWindow.GetSaveDialog().FilterIndex = CInt((index / 2)) + 1
                        Catch
                        End Try
                        Exit For
                    End If
                Next
            End If

            MainWindow.GetSaveDialog().FileName = CalibrationGlobals.Calibrations(calibIndex).NomeInCalibrazione
            MainWindow.GetSaveDialog().AddExtension = True


            MainWindow.GetSaveDialog().RestoreDirectory = True
            MainWindow.GetSaveDialog().OverwritePrompt = False


            Dim mylockUpdate As Boolean
            mylockUpdate = CalibrationUtilities.IsFileDialogOpen
            CalibrationUtilities.IsFileDialogOpen = True
            If MainWindow.GetSaveDialog().ShowDialog(MainWindow) <> DialogResult.OK Then
                CalibrationUtilities.IsFileDialogOpen = mylockUpdate
                Exit Sub
            End If
            CalibrationUtilities.IsFileDialogOpen = mylockUpdate

            Dim lFlagAnswerYES As Boolean = False
            CalibrationGlobals.Calibrations(calibIndex).DIRTROVATA_EDITOR = CalneZa.FileModule.GetPath(MainWindow.GetSaveDialog().FileName)

            If File.Exists(MainWindow.GetSaveDialog().FileName) Then
                Dim args(0) As String
                args(0) = vbCrLf & MainWindow.GetSaveDialog().FileName

                Select Case MessageService.ShowMessage(MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNoCancel, 25, args)
                    Case MsgBoxResult.Cancel
                        Exit Sub
                    Case MsgBoxResult.Yes
                        lFlagAnswerYES = True
                    Case Else
                        Exit Sub
                End Select
            Else
                lFlagAnswerYES = True
            End If

            If lFlagAnswerYES = True Then



                fileNameNoExt = CalneZa.FileModule.GetFileWithoutExt(MainWindow.GetSaveDialog().FileName)
                ApplicationModule.SharedData.Salva_Settaggi(ApplicationModule.RemoteDeviceManagement, ApplicationModule.CurrentAlterDevice, AppSettingsKeys.ApplicationKey, "Editor", "DefaultSaveEXT" & CStr(CalibrationGlobals.Calibrations(calibIndex).Requested_Calibration_Type).Trim, IO.Path.GetExtension(MainWindow.GetSaveDialog().FileName).ToUpper(), False, False)


                Dim headerObject As New OggettoDescrittoreClassFromDatabase
                headerObject = FindType50Object(calibIndex)


                If headerObject Is Nothing Then
                    If Len(fileNameNoExt) > 0 Then
                        Exit Do
                    End If

                Else
                    If GetType50ByteLength(calibIndex) > 0 Then
                        If Len(fileNameNoExt) > 0 Then
                            If Len(fileNameNoExt) > GetType50ByteLength(calibIndex) Then
                                If CalibrationGlobals.ExportCount = 1 Then
                                    If CalibrationGlobals.SavedCount = 1 And isBatchSave = False Then
                                        Dim args(2) As String
                                        args(0) = CStr(GetType50ByteLength(calibIndex))
                                        args(1) = CStr(Len(fileNameNoExt))
                                        args(2) = Left(fileNameNoExt, GetType50ByteLength(calibIndex))
                                        Select Case MessageService.ShowMessage(MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNoCancel, 45, args)
                                            Case MsgBoxResult.Cancel
                                                Exit Sub
                                            Case MsgBoxResult.Yes
                                                Exit Do
                                        End Select
                                    Else
                                        Dim args(2) As String
                                        args(0) = CStr(GetType50ByteLength(calibIndex))
                                        args(1) = CStr(Len(fileNameNoExt))
                                        args(2) = Left(fileNameNoExt, GetType50ByteLength(calibIndex))
                                        Select Case MessageService.ShowMessage(MainWindow, ApplicationModule.SettingsDataSet, ApplicationModule.CalibrationDataSet, CalibrationGlobals.LanguageCode, MsgBoxStyle.YesNoCancel, 46, args)
                                            Case MsgBoxResult.Cancel
                                                Exit Sub
                                            Case MsgBoxResult.Yes
                                                Exit Do
                                        End Select
                                    End If
                                Else
                                    Exit Do
                                End If
                            Else
                                Exit Do
                            End If
                        End If
                    End If
                End If
            End If

        Loop



        Dim fileName As String = ""
        Dim fileExt As String = ""
        If Len(Trim(MainWindow.GetSaveDialog().FileName)) > 4 Then
            fileName = Trim(MainWindow.GetSaveDialog().FileName)
            fileExt = "." & CalneZa.FileModule.GetExtension(fileName)
        Else
            Exit Sub
        End If


        If fileName <> "" Then
            IsSavingCalibration = True
            If CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.TabelType = 1 Then
                If Not CalibrationGlobals.Calibrations(calibIndex).GiaLettaTutta Then
                    If ReadCalibrationRange(calibIndex, 0, CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.num_bytes_tabella - 1, CalibrationGlobals.Calibrations(calibIndex).BasicCalibrationInfo.MaxDownloadBuffer) Then
                        CalibrationGlobals.Calibrations(calibIndex).GiaLettaTutta = True
                        MarkAllObjectsRead(calibIndex)
                    End If
                End If
                If CalibrationGlobals.Calibrations(calibIndex).GiaLettaTutta Then
                    SaveCalibrationTableToFile(calibIndex, fileName, False, saved)
                End If
            Else
                SaveCalibrationTableToFile(calibIndex, fileName, False, saved)
            End If

            ComparisonHelpers.RefreshMenus(True)
            IsSavingCalibration = False
            WorkspaceStorage.ExportWorkspace()
        End If

        UpdateCalibTabTitles(calibIndex)
    End Sub

    Public Function GetObjectByteLength(ByVal descriptor As OggettoDescrittoreClassFromDatabase) As Integer
        With descriptor
            If .lunghezza_in_bytes.QByte < 8 Then Return 8
            Return .lunghezza_in_bytes.QByte
        End With
    End Function

    Public Function GetType50ByteLength(ByVal calibIndex As Integer) As Integer
        Dim objectCount As Integer
        GetType50ByteLength = 0
        objectCount = CalibrationGlobals.Calibrations(calibIndex).num_oggetti
        For index = 1 To objectCount
            With CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index)
                Select Case .tipo
                    Case 50
                        GetType50ByteLength = .lunghezza_in_bytes.QByte
                        Exit For
                    Case Else
                End Select
            End With
        Next index
    End Function

    Public Function GetType50ObjectSize(ByVal calibIndex As Integer, ByRef objectIndex As Integer) As Integer
        Dim objectCount As Integer
        objectIndex = -1
        GetType50ObjectSize = 8
        objectCount = CalibrationGlobals.Calibrations(calibIndex).num_oggetti
        For index = 1 To objectCount
            With CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index)
                Select Case .tipo
                    Case 50
                        GetType50ObjectSize = GetObjectByteLength(CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index))
                        objectIndex = index
                        Exit For
                    Case Else
                End Select
            End With
        Next index
    End Function


    Public Function FindType50Object(ByVal calibIndex As Integer) As OggettoDescrittoreClassFromDatabase
        Dim objectCount As Integer
        objectCount = CalibrationGlobals.Calibrations(calibIndex).num_oggetti
        For index = 1 To objectCount
            If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index).tipo = 50 Then
                Return CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index)
            End If
        Next index
        Return Nothing
    End Function

    Public Function FindType10Object(ByVal calibIndex As Integer) As OggettoDescrittoreClassFromDatabase
        Dim objectCount As Integer
        objectCount = CalibrationGlobals.Calibrations(calibIndex).num_oggetti
        For index = 1 To objectCount
            If CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index).tipo = 10 Then
                Return CalibrationGlobals.Calibrations(calibIndex).OGGETTI_ARRAY(index)
            End If
        Next index
        Return Nothing
    End Function

End Module
End Namespace
