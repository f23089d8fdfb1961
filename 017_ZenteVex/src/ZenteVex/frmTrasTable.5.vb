' Uploads the selected bin image to a device, optionally with a binary built from a chosen
' calibration, and keeps the bin and calibration grids to a single selected row.
' RunCalibrationUpload checks the device row and files, waits for the bin file to be released, and
' writes any calibration binary to a temporary file. It then calls
' ProgrammingConstants.ProgramDevice and deletes the temporary file afterward. Each selection
' handler first disables its grid, so a SelectionChanged raised while it refreshes the stored path
' fields and the transfer view finds Enabled False and returns.
Imports System.IO
Imports TalvaLor
Imports CalneZa
Imports App.Notifications
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports JalriRia
Imports PriteVia

Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl

#Region " Close Tables "

    ''' <summary>
    ''' Disposes the shared data set only if it exists; the field still refers to the disposed
    ''' object afterward.
    ''' </summary>
    Private Sub DisposeDataSet()
        If ProgrammingConstants.SharedDataSet IsNot Nothing Then ProgrammingConstants.SharedDataSet.Dispose()
    End Sub

#End Region

#Region " Transfer Calibration to Device "

    ''' <summary>
    ''' When ShowMessageIfCalibrationNotValid is False, the calibration grid selection is ignored
    ''' and an empty calibration path is passed on to verification and programming.
    ''' </summary>
    Private Sub RunCalibrationUpload(ByVal ShowMessageIfCalibrationNotValid As Boolean)
        Dim bSecurityKeyWarning As Boolean = False
        Dim bSecurityKeyFlag As Boolean = False
        Dim oInstructions As Programming.Instruction() = New Programming.Instruction(-1) {}
        Dim sDeviceFileName As String = ""
        ' A nonzero PendingShortValue later becomes Requested_Calibration_Type_assignment; only in
        ' that case must a device row be selected and its device file exist.
        If DeviceGridHelper.PendingShortValue <> 0 Then
            If Me.ListaDevice.SelectedRows.Count = 0 Then Exit Sub
            Dim iSelectedIndex As Integer = Me.ListaDevice.SelectedRows(0).Index
            ' DeviceIndexColumn maps the grid row to its row in the Devices table, which may
            ' differ from the grid index.
            Dim iDeviceIndex As Integer = CInt(Me.ListaDevice.Rows(iSelectedIndex).Cells("DeviceIndexColumn").Value)
            ' A device with a ChildrenCount above zero is skipped silently.
            If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(iDeviceIndex)("ChildrenCount")) > 0 Then Exit Sub
            sDeviceFileName = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, iSelectedIndex)
            ' Existence is checked on the name with the multi-device suffix removed, but the
            ' suffixed name is what ProgramDevice receives.
            If Not File.Exists(StartupModule.SharedData.CleanMultiDeviceSuffix(sDeviceFileName)) Then Exit Sub
        End If
        Dim MemoryMapCalFile As String = GetSelectedBinName()
        Dim FullPathName As String = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & MemoryMapCalFile)
        If Not File.Exists(FullPathName) Then
            ' A missing bin file only raises FlagSeven and returns without any message here.
            MainMenuNotifier.FlagSeven = True
            Exit Sub
        End If
        ' The loop polls FileIsInUse until the file is free or _waitTimeoutMs passes. The timeout
        ' is checked before each test, so a free file passes after a single test. A file still
        ' locked past the limit shows message 103 with its path and aborts.
        Dim sw As New Stopwatch()
        sw.Start()
        Do
            If sw.ElapsedMilliseconds > _waitTimeoutMs Then
                Dim vbox As String() = {FullPathName}
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI,
                                                             MessageTexts.DialogTexts.CommonMenuFile,
                                                             MessageTexts.DialogTexts.AppMenuFile,
                                                             StartupModule.LanguageCode,
                                                             MsgBoxStyle.OkOnly,
                                                             103, vbox)
                Exit Sub
            End If
        Loop While FileModule.FileIsInUse(FullPathName)
        ' Both names stay empty when no calibration type is pending, and ProgramDevice then
        ' receives empty strings for them.
        Dim oTempNameImmagineCalibrazion As String = ""
        Dim oNewTempNameCalibrazionFile As String = ""
        If DeviceGridHelper.PendingShortValue <> 0 Then
            Dim selectedSetupCal As String = GetSelectedFileName(MainCalibrationList)
            If selectedSetupCal <> "" And ShowMessageIfCalibrationNotValid Then
                oTempNameImmagineCalibrazion = CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(Me.TreeDirectoryControl) & "\" & selectedSetupCal)
            Else
                oTempNameImmagineCalibrazion = ""
            End If

            ' Verification runs even with an empty calibration path, and a False result aborts
            ' before any temporary file exists.
            If Not VerificaCalibrazioneXMLCondevice(oTempNameImmagineCalibrazion, sDeviceFileName) Then Exit Sub
            If oTempNameImmagineCalibrazion <> "" Then
                ' A random name in the temp folder receives the converted calibration binary.
                oNewTempNameCalibrazionFile = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
                Dim Calibrazione As Calibration = New Calibration(StartupModule.DefaultLanguageId, StartupModule.ServerNodes(0).ECTCommObj, StartupModule.IsUpdateAvailable, StartupModule.SharedData, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.DevicesRootPath)
                Calibrazione.Requested_Calibration_Type_assignment = DeviceGridHelper.PendingShortValue
                Calibrazione.BasicCalibrationInfo.Devicename = StartupModule.CurrentDeviceId
                Calibrazione.BasicCalibrationInfo.TabelType = 0
                Calibrazione.BasicCalibrationInfo.CurrentDeviceIsEncrypted = ProgrammingConstants.DeviceIsEncrypted
                ' On conversion failure, any partial temporary file is removed and the upload
                ' stops before the device is contacted.
                If Not Calibrazione.CreaFileBinarioCheContieneIDatiDellaCalibrazione(False, AppForms.AppContext.MainFormContainer.frmMDI, MainFormController._isDeviceMode,
                                                                                     ProgrammingConstants.SessionTag,
                                                                                     ProgrammingConstants.SharedDataSet,
                                                                                     ProgrammingConstants.DeviceIsEncrypted,
                                                                                     0, oTempNameImmagineCalibrazion, "", oNewTempNameCalibrazionFile,
                                                                                     StartupModule.KeyField, 0) Then
                    If File.Exists(oNewTempNameCalibrazionFile) Then
                        Try
                            File.Delete(oNewTempNameCalibrazionFile)
                        Catch ex As Exception
                        End Try
                    End If
                    Dim oCaption As String = "Failed to convert calibration file to binary format"
                    MsgBox(oCaption, MsgBoxStyle.Exclamation, "!")
                    Exit Sub
                Else
                    ' Close is reached only on the success path.
                    Calibrazione.Close()
                End If

            End If
        End If
        ' Runs before the control is disabled; its return value is not examined.
        StartupModule.ServerNodes(0).ECTCommObj.SCO_Server_CheckCodiceInterfacciaCan(DongleStartup.CommandFlags.CanCode, 0, 0)

        ' Every earlier Exit Sub happens before this line, so the control is never left disabled
        ' by those exits.
        Me.Enabled = False
        Dim oPCparams As String = ""
        Dim pOperatorList As CommonModuleAC.KeyValue() = New CommonModuleAC.KeyValue(-1) {}


        ' A return of zero is treated as success; only then are the security key values read.
        If (ProgrammingConstants.ProgramDevice(AppForms.AppContext.MainFormContainer.frmMDI,
                                               False, FullPathName, "", 0, "", 0,
                                               oNewTempNameCalibrazionFile,
                                               oTempNameImmagineCalibrazion,
                                               DeviceGridHelper.PendingByteValue,
                                               0, sDeviceFileName, "", oInstructions,
                                               pOperatorList, 1, oPCparams, "0", bSecurityKeyWarning, bSecurityKeyFlag) = 0) Then
            If bSecurityKeyWarning Then
                ' Message 40 receives the negated flag and the flag as strings, so a True flag
                ' gives {"False", "True"}.
                Dim pArguments() As String = {CStr(Not bSecurityKeyFlag), CStr(bSecurityKeyFlag)}
                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI,
                                                             MessageTexts.DialogTexts.CommonMenuFile,
                                                             MessageTexts.DialogTexts.AppMenuFile,
                                                             StartupModule.LanguageCode,
                                                             MsgBoxStyle.OkOnly, 40, pArguments)
            End If
        End If
        ' The temporary binary is removed whatever ProgramDevice returned, and deletion errors are
        ' ignored.
        If File.Exists(oNewTempNameCalibrazionFile) Then
            Try
                File.Delete(oNewTempNameCalibrazionFile)
            Catch ex As Exception
            End Try
        End If
        Me.Enabled = True
    End Sub

#End Region

#Region " Search In MemoryMap "

    ''' <summary>
    ''' Matches cString against each ID after trimming and upper-casing both. It returns True at the
    ''' first match whose TogetherWith is non-empty, so a matching row with an empty TogetherWith is
    ''' passed over and the search continues.
    ''' </summary>
    Private Function IsIdInMemoryMap(ByVal cString As String) As Boolean
        Dim bFound As Boolean = False

        If Not ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap") Then Return bFound

        Dim mMap As DataTable = ProgrammingConstants.SharedDataSet.Tables("MemoryMap")
        If mMap.Rows.Count <= 0 Then Return bFound
        ' The counter is 1-based, so each row is read at index i - 1.
        For i As Integer = 1 To mMap.Rows.Count
            Dim cTempString As String = Trim(UCase(CStr(mMap.Rows(i - 1)("ID"))))
            Dim cS As String = Trim(UCase(cString))
            If cTempString = cS Then
                If CStr(mMap.Rows(i - 1)("TogetherWith")) <> "" Then
                    bFound = True
                    Exit For
                End If
            End If
        Next

        Return bFound
    End Function

    ''' <summary>
    ''' Compares "." plus each ID with the extension for PendingByteValue. For example, ID "bin"
    ''' becomes ".BIN" and matches an extension ".bin". It returns at the first matching row whose
    ''' TogetherWith is non-empty.
    ''' </summary>
    Private Function IsCurrentDeviceInMemoryMap() As Boolean
        If Not ProgrammingConstants.SharedDataSet.Tables.Contains("MemoryMap") Then Return False


        Dim mMap As DataTable = ProgrammingConstants.SharedDataSet.Tables("MemoryMap")
        ' The extension is looked up before the empty-table check, so it is fetched even when the
        ' table has no rows.
        Dim cS As String = DeviceGridHelper.GetFileExtensionByType(ProgrammingConstants.SharedDataSet, DeviceGridHelper.PendingByteValue)
        If mMap.Rows.Count <= 0 Then Return False


        For i As Integer = 1 To mMap.Rows.Count
            Dim cTempString As String = Trim(UCase("." & CStr(mMap.Rows(i - 1)("ID"))))
            If cTempString = Trim(UCase(cS)) AndAlso CStr(mMap.Rows(i - 1)("TogetherWith")) <> "" Then
                Return True
            End If
        Next

        Return False
    End Function


#End Region

#Region " Import Bin "

    ''' <summary>
    ''' While the grid is disabled, a nested SelectionChanged does nothing. The grid is scrolled
    ''' only after it is enabled again.
    ''' </summary>
    Private Sub ListaBinClick(sender As Object, e As EventArgs) Handles ListaBin.SelectionChanged
        If ListaBin.Enabled Then
            ListaBin.Enabled = False

            UpdateSelectedBinInfo()

            UpdateTransferView(False)

            ListaBin.Enabled = True
            ConnectionServices.ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(ListaBin)
        End If
    End Sub

    ''' <summary>
    ''' With no selected row, all three fields are cleared so later readers see empty strings rather
    ''' than a stale file.
    ''' </summary>
    Private Sub UpdateSelectedBinInfo()
        If ListaBin.SelectedRows.Count = 0 Then
            _lastPath = ""
            _lastFileName = ""
            _encryptionKey = ""
        Else
            Dim iIndex As Integer = ListaBin.SelectedRows(0).Index
            Dim dgvr As DataGridViewRow
            For Each dgvr In ListaBin.SelectedRows
                ' Keeps only the row at SelectedRows(0) selected, even if the grid allows
                ' multi-select.
                If dgvr.Index <> iIndex Then dgvr.Selected = False
            Next

            ' Cell 1 holds the file name relative to the tree path; it and the derived names are
            ' stored upper-cased.
            _lastPath = UCase(CStr(ListaBin.Rows(iIndex).Cells(1).Value))
            _lastFileName = UCase(CalneZa.MessageModule.MessageBoxHelper.NormalizeSlash(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(Me.TreeDirectoryControl) & "\" & _lastPath))
            ' _encryptionKey is taken from the extension of the full upper-cased path through
            ' FileModule.GetFileExtWithoutDot.
            _encryptionKey = UCase(FileModule.GetFileExtWithoutDot(UCase(Trim(_lastFileName))))
            ListaBin.Tag = _lastPath
        End If
    End Sub

#End Region

#Region " MainCalibrationList SelectionChanged "

    ''' <summary>
    ''' Serves both calibration grids; the sender decides which grid is guarded, trimmed and
    ''' scrolled.
    ''' </summary>
    Private Sub GridClick(sender As Object, e As EventArgs) Handles MainCalibrationList.SelectionChanged, SetupCalibrationList.SelectionChanged
        Dim dgv As DataGridView = (CType(sender, DataGridView))

        If dgv.Enabled Then
            dgv.Enabled = False

            SelectSingleRow(dgv)

            UpdateTransferView(False)

            dgv.Enabled = True
            ConnectionServices.ConnectionManager.Scroll_Lista_Devices_All_Desired_CurrentCondition(dgv)
        End If
    End Sub

    ''' <summary>
    ''' With no selected row, nothing changes and the grid's Tag keeps its previous value. Otherwise
    ''' only SelectedRows(0) stays selected, and Tag receives its upper-cased cell 1 text.
    ''' </summary>
    Private Sub SelectSingleRow(ByVal dgv As DataGridView)
        If dgv.SelectedRows.Count <> 0 Then
            Dim iIndex As Integer = dgv.SelectedRows(0).Index
            Dim dgvr As DataGridViewRow
            For Each dgvr In dgv.SelectedRows
                If dgvr.Index <> iIndex Then dgvr.Selected = False
            Next
            dgv.Tag = UCase(CStr(dgv.Rows(iIndex).Cells(1).Value))
        End If
    End Sub

#End Region


End Class
End Namespace
