' Handles the two save-calibration buttons: it exports the calibration selected in the main or
' setup grid as an S-record file. The click handler checks the selected device and source file,
' waits until the source file is no longer in use, and asks for a destination with a save dialog.
' It then has TalvaLor.Calibration convert the source into a binary temporary file and passes
' those bytes to SaveCalibrationBuffer. That method gets the target address range from the device
' memory map, writes the S-record and stores the chosen address-space index in the user settings
' file. SaveCalibrationRecords writes the same way but gets its range from TryLoadSRecordRange,
' looked up by parameter name.
Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits System.Windows.Forms.UserControl

#Region "Save Calibration Button"

    ''' <summary>
    ''' Both buttons share this handler, and the sender's Name picks the grid and calibration type:
    ''' 1 for the main list, 3 for the setup list. Any other sender returns at once.
    ''' </summary>
    Private Sub OnSaveCalibrationClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SaveMainCalibrationSRecord.Click, SaveSetupCalibrationSRecord.Click

        Dim GridToSave As DataGridView
        Dim TypeOfCalibration As Integer

        If CType(eventSender, DevComponents.DotNetBar.ButtonX).Name = SaveMainCalibrationSRecord.Name Then
            GridToSave = MainCalibrationList
            TypeOfCalibration = 1
        ElseIf CType(eventSender, DevComponents.DotNetBar.ButtonX).Name = SaveSetupCalibrationSRecord.Name Then
            GridToSave = SetupCalibrationList
            TypeOfCalibration = 3
        Else
            Exit Sub
        End If

        Dim strChanges(-1) As TalvaLor.Programming.Instruction

        Dim IndexSelected As Integer = -1

        Dim DeviceIndex As Integer = 0
        Dim StrFileNameParam As String = ""
        Dim FullFileNameParam As String = ""

        ' Nothing happens unless a device row is selected, and only the first selected row is
        ' used.
        If ListaDevice.SelectedRows.Count <> 0 Then

            'prendo l'indice selezionato
            IndexSelected = ListaDevice.SelectedRows(0).Index

            'prendo il device index
            DeviceIndex = CInt(ListaDevice.Rows(IndexSelected).Cells("DeviceIndexColumn").Value)

            ' DeviceIndex comes from the row's DeviceIndexColumn value, not from the grid row
            ' position, and indexes the shared Devices table. Only devices whose ChildrenCount is
            ' zero or less go on to save.
            If CInt(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(DeviceIndex).Item("ChildrenCount")) <= 0 Then

                ' The path may carry a multi-device ID, so the suffix is removed before checking
                ' that the device's calibration file exists. If it does not exist, the handler
                ' ends silently.
                Dim CalibrationPath As String = PriteVia.StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, IndexSelected)

                'controllo se esistono le calibrazioni
                If (IO.File.Exists(PriteVia.StartupModule.SharedData.CleanMultiDeviceSuffix(CalibrationPath))) Then

                    'prendo il nome
                    StrFileNameParam = GetSelectedFileName(GridToSave)

                    ' The source is the selected grid file name placed under the directory tree's
                    ' current path, with slashes normalized.
                    FullFileNameParam = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & StrFileNameParam)

                    ' A missing source file only raises the notifier flag and ends without a
                    ' dialog.
                    If (Not IO.File.Exists(FullFileNameParam)) Then
                        App.Notifications.MainMenuNotifier.FlagSeven = True
                        Exit Sub
                    End If

                    ' Polls FileIsInUse until the file is released. Once _waitTimeoutMs
                    ' milliseconds pass, message 103 names the file and the save is abandoned.
                    Dim WatchChecker As Stopwatch = New Stopwatch()
                    WatchChecker.Start()

                    Do
                        If WatchChecker.ElapsedMilliseconds > _waitTimeoutMs Then
                            Dim frmMsg() As String = {FullFileNameParam}
                            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 103, frmMsg)
                            Exit Sub
                        End If
                    Loop While CalneZa.FileModule.FileIsInUse(FullFileNameParam)

                    Dim filtro, titolo As String
                    titolo = ""
                    filtro = ""

                    ' A filter string that starts with a separator would leave an odd number of
                    ' pipe-delimited parts, which FileDialog.Filter rejects, so one leading pipe
                    ' is removed.
                    filtro = CalneZa.ECTConst.filtroAltreCalibrazioniSxx_Save1
                    If filtro.StartsWith("|") Then
                        filtro = filtro.Substring(1)
                    End If

                    titolo = MessageTexts.DialogTexts.GetText("SAVE_XCALIBRATION_TITLE", "STANDARD_SAVE")

                    Dim myDlg As New SaveFileDialog
                    Dim StrFileExt As String
                    Dim OLDmyDlgValue As Boolean
                    Dim CheckExt As Boolean

                    Do
                        myDlg.InitialDirectory = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))

                        ' The dialog is reset on every pass, so after a declined overwrite it
                        ' reopens at the tree path with the source name, without its extension, as
                        ' the suggestion.
                        myDlg.FileName = CalneZa.FileModule.GetFileWithoutExt(StrFileNameParam)
                        myDlg.Title = titolo
                        ' Removing the dot and upper-casing ".S19" gives "S19", and the dialog
                        ' appends this when the typed name has no extension.
                        myDlg.DefaultExt = UCase(Replace(".S19", ".", ""))
                        myDlg.Filter = filtro
                        myDlg.RestoreDirectory = True
                        ' Overwrite is confirmed by message 25 below, so the dialog's own prompt
                        ' is turned off.
                        myDlg.OverwritePrompt = False

                        ' IsServerConnected is forced to True only while the dialog is open. The
                        ' previous value is restored on both the cancel path and the OK path.
                        OLDmyDlgValue = PriteVia.StartupModule.IsServerConnected
                        PriteVia.StartupModule.IsServerConnected = True
                        If myDlg.ShowDialog(AppForms.AppContext.MainFormContainer.frmMDI) <> System.Windows.Forms.DialogResult.OK Then
                            PriteVia.StartupModule.IsServerConnected = OLDmyDlgValue
                            Exit Sub
                        End If

                        PriteVia.StartupModule.IsServerConnected = OLDmyDlgValue
                        CheckExt = False

                        ' When the chosen file already exists, Yes accepts it and No reopens the
                        ' dialog. The loop also repeats whenever the chosen name has no extension.
                        If System.IO.File.Exists(myDlg.FileName) Then
                            Dim myArr(0) As String
                            myArr(0) = vbCrLf & myDlg.FileName
                            Select Case CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo, 25, myArr)
                                Case MsgBoxResult.Cancel : Exit Sub
                                Case MsgBoxResult.Yes : CheckExt = True
                                Case Else
                            End Select
                        Else
                            CheckExt = True
                        End If
                    Loop While (CheckExt = False) OrElse (Len(CalneZa.FileModule.GetFileExtWithoutDot(myDlg.FileName)) <= 0)

                    StrFileExt = ""

                    ' From here StrFileExt holds the whole trimmed destination path, not an
                    ' extension, and it is passed on as the target file name.
                    If Len(Trim(myDlg.FileName)) > 4 Then 'se questa lunghezza inferiore allora file inesistente o estensione
                        StrFileExt = Trim(myDlg.FileName)
                        Dim CurrExt As String = "." & CalneZa.FileModule.GetExtension(StrFileExt)

                        If StrFileExt = "" Then
                            'nothing to do exit
                            Exit Sub
                        End If

                        Dim MyCalibration As TalvaLor.Calibration
                        ' A random name in the system temp folder receives the binary produced by
                        ' the conversion.
                        Dim currTemp As String = IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName())

                        MyCalibration = New TalvaLor.Calibration(PriteVia.StartupModule.DefaultLanguageId, PriteVia.StartupModule.ServerNodes(0).ECTCommObj, PriteVia.StartupModule.IsUpdateAvailable, PriteVia.StartupModule.SharedData, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode,
                            ApplicationContext.ConfigLocations.DevicesRootPath)

                        ' Carries the grid's type (1 or 3) into the conversion, the same value
                        ' that later selects the memory map.
                        MyCalibration.Requested_Calibration_Type_assignment = TypeOfCalibration

                        'calibrazione in uso
                        MyCalibration.BasicCalibrationInfo.Devicename = PriteVia.StartupModule.CurrentDeviceId

                        MyCalibration.BasicCalibrationInfo.TabelType = 0

                        MyCalibration.BasicCalibrationInfo.CurrentDeviceIsEncrypted = DeviceProgramming.ProgrammingConstants.DeviceIsEncrypted

                        ' Converts FullFileNameParam into currTemp. Only a True result leads to
                        ' reading the bytes and writing the S-record.
                        If MyCalibration.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, AppForms.AppContext.MainFormContainer.frmMDI, JalriRia.MainFormController._isDeviceMode, DeviceProgramming.ProgrammingConstants.SessionTag, DeviceProgramming.ProgrammingConstants.SharedDataSet, DeviceProgramming.ProgrammingConstants.DeviceIsEncrypted, 0, FullFileNameParam, "", currTemp, PriteVia.StartupModule.KeyField, 0) Then

                            Dim configdata As Byte() = IO.File.ReadAllBytes(currTemp)

                            SaveCalibrationBuffer(DeviceProgramming.ProgrammingConstants.SessionTag, configdata, TypeOfCalibration, StrFileExt)

                            ' The temp file is removed once its bytes are in memory. A failed
                            ' delete is ignored, so it cannot stop a save that has already
                            ' completed.
                            If IO.File.Exists(currTemp) Then
                                Try
                                    IO.File.Delete(currTemp)
                                Catch ex As Exception

                                End Try
                            End If

                        Else
                            MsgBox("Failed to convert calibration file to binary format", MsgBoxStyle.Exclamation, "!")
                        End If

                        ' Closed after both success and failure of the conversion.
                        MyCalibration.Close()

                    End If

                End If


            End If

        End If

    End Sub

    ''' <summary>
    ''' Writes configdata as an S-record at the range that the device memory map gives for
    ''' CalibrationType. DeviceName is passed the session tag and StrFileName the full destination
    ''' path.
    ''' </summary>
    Private Sub SaveCalibrationBuffer(ByVal DeviceName As String, configdata() As Byte,
            ByVal CalibrationType As Integer,
            ByVal StrFileName As String)

        Dim StrSerialNumber As String = ""
        Dim StrFileExt As String = ""
        Dim StrFilePath As String = ""
        ' Splits the destination into path, name and extension. Only the extension is used below,
        ' to choose the S-record format.
        CalneZa.FileModule.dividi_nome_file(StrFileName, StrFilePath, StrSerialNumber, StrFileExt)

        Dim address_start As ULong
        Dim address_stop As ULong
        Dim Parameter_ID As Byte
        Dim oo As Boolean
        Dim iTotalCount As Integer

        Dim lSelectedDestinationAddressSpaceIndex As Integer = -1

        ' The first checked destination table becomes a 1-based index, so the first item gives 1.
        ' When nothing is checked, -1 is passed.
        If (ListaDestTab.CheckedIndices.Count > 0) Then
            lSelectedDestinationAddressSpaceIndex = ListaDestTab.CheckedIndices(0) + 1
        End If

        ' On success this fills the start and stop addresses and the parameter ID for the buffer
        ' length. On failure, message 226 appears only when oo is False.
        If DeviceProgramming.ProgrammingConstants.TryReadMemoryMap(DeviceName, CalibrationType, lSelectedDestinationAddressSpaceIndex, iTotalCount, configdata.Length, address_start, address_stop, Parameter_ID, oo) Then

            Dim ReturnedSRecordAddress As Integer
            Dim SelectedSRecordAddress As Integer
            Dim FileAlreadyExist As Boolean
            Dim ExtraMessage As String
            Dim Answer As MsgBoxResult

            ' The last used address-space index is read from the user file. Val makes a missing or
            ' non-numeric value 0.
            ReturnedSRecordAddress = CInt(Val(PriteVia.StartupModule.SharedData.Carica_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SRecordAddressSpace", "Index", False)))
            SelectedSRecordAddress = ReturnedSRecordAddress
            FileAlreadyExist = False
            ExtraMessage = ""

            ' The range is inclusive: 0x1000 to 0x1FFF holds 4096 bytes. A 5000-byte buffer would
            ' trigger warning 228 with both sizes, with No as the default button, and only Yes
            ' writes anyway.
            If ((address_stop - address_start) + 1 < configdata.Length) Then
                Dim frmMsg() As String = {Str((address_stop - address_start) + 1), Str(configdata.Length)}
                Answer = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, frmMsg)
            Else
                Answer = MsgBoxResult.Yes
            End If

            If Answer = MsgBoxResult.Yes Then
                ' SalvaBufferSRecord gets both the stored and the selected address-space index.
                ' After a successful write, the selected one is saved back so the next save starts
                ' from it.
                If TalvaLor.CalibrationModule.SalvaBufferSRecord(StrFileExt, address_start, address_stop, configdata, Parameter_ID, StrFileName, ReturnedSRecordAddress, SelectedSRecordAddress, FileAlreadyExist, ExtraMessage, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, True) = True Then

                    Call PriteVia.StartupModule.SharedData.Salva_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SRecordAddressSpace", "Index", Str(SelectedSRecordAddress), False, False)
                    ' A successful write also adds the file to the recently used files menu.
                    ApplicationContext.ConfigLocations.RefreshLastUsedFilesConfigurationMenu(StrFileName)
                Else
                    ' A failed write shows message 225 only when the file already existed, with
                    ' ExtraMessage filled by SalvaBufferSRecord. Other failures show nothing here.
                    If FileAlreadyExist Then
                        Dim frmMsg() As String = {ExtraMessage}
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 225, frmMsg)

                    End If
                End If
            End If

        Else
            If (oo = False) Then
                Dim frmMsg() As String = {} : CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 226, frmMsg)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Follows the same confirm, write and settings steps as SaveCalibrationBuffer. The difference
    ''' is that the range comes from TryLoadSRecordRange, keyed by paramName and the modulated flag,
    ''' rather than from the calibration type and the checked destination table.
    ''' </summary>
    Private Sub SaveCalibrationRecords(ByVal DeviceName As String, configdata() As Byte,
            ByVal paramName As String, ByVal modulated As Boolean,
            ByVal StrFileName As String)

        Dim StrSerialNumber As String = ""
        Dim StrFileExt As String = ""
        Dim StrFilePath As String = ""
        CalneZa.FileModule.dividi_nome_file(StrFileName, StrFilePath, StrSerialNumber, StrFileExt)

        Dim address_start As ULong = 0
        Dim address_stop As ULong = 0
        Dim Parameter_ID As Byte
        Dim address_startU As ULong
        Dim address_stopU As ULong
        Dim Parameter_IDU As Byte
        Dim oo As Boolean

        ' The lookup fills separate locals, which are copied into the working range only on
        ' success, so a failed lookup leaves start and stop at 0.
        If TryLoadSRecordRange(DeviceName, paramName, modulated, configdata.Length, address_startU, address_stopU, Parameter_IDU, oo) Then
            address_start = address_startU
            address_stop = address_stopU
            Parameter_ID = Parameter_IDU

            Dim ReturnedSRecordAddress As Integer
            Dim SelectedSRecordAddress As Integer
            Dim FileAlreadyExist As Boolean
            Dim ExtraMessage As String
            Dim Answer As MsgBoxResult

            ReturnedSRecordAddress = CInt(Val(PriteVia.StartupModule.SharedData.Carica_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SRecordAddressSpace", "Index", False)))
            SelectedSRecordAddress = ReturnedSRecordAddress
            FileAlreadyExist = False
            ExtraMessage = ""

            ' Same inclusive capacity check as in SaveCalibrationBuffer: fewer bytes in the range
            ' than in the buffer asks for confirmation before truncating.
            If ((address_stop - address_start) + 1 < configdata.Length) Then
                Dim frmMsg() As String = {Str((address_stop - address_start) + 1), Str(configdata.Length)}
                Answer = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 228, frmMsg)
            Else
                Answer = MsgBoxResult.Yes
            End If

            If Answer = MsgBoxResult.Yes Then
                If TalvaLor.CalibrationModule.SalvaBufferSRecord(StrFileExt, address_start, address_stop, configdata, Parameter_ID, StrFileName, ReturnedSRecordAddress, SelectedSRecordAddress, FileAlreadyExist, ExtraMessage, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, True) = True Then

                    Call PriteVia.StartupModule.SharedData.Salva_Settaggi(PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, "SRecordAddressSpace", "Index", Str(SelectedSRecordAddress), False, False)
                    ApplicationContext.ConfigLocations.RefreshLastUsedFilesConfigurationMenu(StrFileName)
                Else
                    If FileAlreadyExist Then
                        Dim frmMsg() As String = {ExtraMessage}
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 225, frmMsg)

                    End If
                End If
            End If

        Else
            ' As in SaveCalibrationBuffer, a failed lookup reports error 226 only when oo is
            ' False.
            If (oo = False) Then
                Dim frmMsg() As String = {} : CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.AppMenuFile, PriteVia.StartupModule.LanguageCode, MsgBoxStyle.Critical, 226, frmMsg)
            End If

        End If

    End Sub


#End Region

End Class
End Namespace
