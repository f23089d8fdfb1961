' Lets the user gather calibration and header files for a selected device into an HDP or CRP
' package and save it. Load2 must run first: it sets CallerName and calls translation, which
' builds the grid columns, fills ListaDevice, restores the saved folder and file, and loads the
' device memory map into MemoryMap_ds. The folder chosen in TreeDirectoryControl or the indirizzo
' box feeds LoadChangeBin, which lists matching files in ListaBin. LoadFileInfo expands the
' selected file into InfoFile, and AddToList passes it through AddCRPfile into ListaCrp,
' converting raw files with Salva_NK. Packaging.PackageFile.SequenceNumber is shared state that
' locks ListaCrp to HDR entries (1) or CPT entries (2) and picks the HDP or CRP extension on save.
' gestione_bottoni runs after most changes; it saves folder settings, keeps one device selected
' and sets the button states.
Option Strict Off
Option Explicit On

Imports TalvaLor
Imports DorroLio
Imports CalneZa
Imports ECTSCLibrary
Imports RemoteDeviceManagementInterface
Imports System.IO
Imports ApplicationContext
Imports App.Notifications
Imports ConnectionServices
Imports ControlHelper
Imports CrpFileServices
Imports DeviceGridUtilities
Imports DeviceProgramming
Imports DeviceSelection
Imports DeviceUiServices
Imports JalriRia
Imports PriteVia
Imports MessageTexts


Namespace ZenteVex
Partial Public Class frmCRPManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Settings key derived from the menu id in Load2. Every Carica_Settaggi and Salva_Settaggi
    ''' call and the ListaBin sort settings use it, so it must be set before translation runs.
    ''' </summary>
    Private CallerName As String
    ''' <summary>
    ''' Full path of the selected device file. carica_settaggi_device sets it, and it is cleared
    ''' when a parent row or no row is selected. AddCRPfile passes it to Salva_NK.
    ''' </summary>
    Private mNodoDevicePercorso As String
    ''' <summary>
    ''' Device code returned by LoadDeviceProperties. It is the key into DevIDVAR for the
    ''' ElfOriented test, and it is empty when no leaf device is selected.
    ''' </summary>
    Private Codice_device As String

    ''' <summary>
    ''' Memory map of the selected device, read from its XML. Its MemoryMap table supplies the file
    ''' extensions listed in ListaBin (rows with ToDeviceVia 2) and the target calibration choices.
    ''' When it is Nothing or has no tables, AddCRPfile skips files that need conversion.
    ''' </summary>
    Private MemoryMap_ds As DataSet
    ''' <summary>
    ''' Passed unchanged to Salva_NK when a file is converted.
    ''' </summary>
    Private Is_simulation As Boolean

    ''' <summary>
    ''' Raised as the last step of ChiusuraControllo so the host can remove the control.
    ''' </summary>
    Public Event CloseMe()

    ''' <summary>
    ''' b_SkipConversion is True only when the selected device has no children (ChildrenCount &lt;=
    ''' 0), and AddToList converts non-package files only then. CollapsedNodeNow is True between
    ''' NodeCollapsing and NodeCollapsed.
    ''' </summary>
    Private b_SkipConversion, CollapsedNodeNow As Boolean

    Private ReadOnly salvablobcrp As Boolean


    ''' <summary>
    ''' Adds the file selected in ListaBin to ListaCrp, choosing the route by its upper-cased
    ''' extension. Nothing happens if the server prompt is cancelled or no row is current. Package
    ''' files are expanded and each entry is added. HDR and CPT files go in as they are. Any other
    ''' file is handed to AddCRPfile for conversion, but only when a leaf device is selected.
    ''' Buttons are refreshed at the end whenever the first checks pass.
    ''' </summary>
    Private Sub AddToList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles AddToList.Click
        Dim index, j As Integer

        ' Cancel in the connection prompt stops the method before any file is read.
        If MainFormController.ConnectToServer(False) = MsgBoxResult.Cancel Then
            Exit Sub
        End If


        If ListaBin.CurrentRow Is Nothing Then
            Exit Sub
        End If

        index = ListaBin.CurrentRow.Index

        If index < 0 Then
            Exit Sub
        End If

        ' Cells(1) holds the file name. Prefixing a dot lets the cases compare against ".HDP" and
        ' the like; for example "cal.hdp" yields ".HDP".
        Select Case "." & UCase(GetFileExtWithoutDot(CStr(ListaBin.Rows(index).Cells(1).Value)))
            Case "." & "HDP"
                Dim localfile(0), realorgfile(0) As String
                ' ReadPackage extracts into the temporary directory. It fills realorgfile with the
                ' extracted file paths and localfile with the device name stored for each entry,
                ' which is how LoadFileInfo shows them. On failure nothing is added.
                If Not Packaging.PackageFile.ReadPackage(AppForms.AppContext.MainFormContainer.frmMDI, CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & ListaBin.Rows(index).Cells(1).Value.ToString, localfile, realorgfile, GetTemporaryDirectory()) Then
                    Exit Select
                End If
                For j = 0 To UBound(realorgfile)
                    ' The arguments are swapped relative to the array names. AddCRPfile takes the
                    ' file path first and the device name second, so each extracted file keeps its
                    ' stored device name.
                    Call AddCRPfile(realorgfile(j), localfile(j))
                Next
            Case "." & "CRP"
                Dim localfile(0), realorgfile(0) As String
                If Not Packaging.PackageFile.ReadPackage(AppForms.AppContext.MainFormContainer.frmMDI, CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & ListaBin.Rows(index).Cells(1).Value.ToString, localfile, realorgfile, GetTemporaryDirectory()) Then
                    Exit Select
                End If
                For j = 0 To UBound(realorgfile)
                    Dim devicename As String = localfile(j)
                    ' For CRP packages the stored device name is kept only when
                    ' HdpCrpIncludeDeviceNameEnabled is nonzero. With 0, every entry is added with
                    ' an empty device name, so entries with the same file name match the same
                    ' ListaCrp row.
                    If StartupModule.HdpCrpIncludeDeviceNameEnabled = 0 Then
                        devicename = ""
                    End If
                    Call AddCRPfile(realorgfile(j), devicename)
                Next
            Case "." & "CPT", "." & "HDR"
                ' HDR and CPT files are already in package form, so they are added directly with
                ' no device name. AddCRPfile then checks that they fit the current list kind.
                Dim fullpathid As String = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & ListaBin.Rows(index).Cells(1).Value.ToString
                Call AddCRPfile(fullpathid, "")
            Case Else
                Dim fullpathid As String = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & ListaBin.Rows(index).Cells(1).Value.ToString

                ' Other files need a device memory map for conversion, so they are added only when
                ' a leaf device is selected. With a parent row selected, the click adds nothing.
                If b_SkipConversion Then
                    Dim Devices_currentdevice_INDEX As Integer = CInt(ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)

                    Dim currentdevice_name As String = Trim(CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Devices_currentdevice_INDEX)("DeviceName")))

                    ' The device key comes from the device file path, which includes the
                    ' multiple-device ID when the selected row needs one.
                    Dim real_file_fullpath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, ListaDevice.SelectedRows(0).Index)

                    Dim real_deviceid_string As String = StartupModule.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(real_file_fullpath)

                    ' For ELF-oriented devices the key gets the ELF name as a suffix, added only
                    ' once. A key "K" with ELFName "core" becomes "K.core", and a key already
                    ' ending in ".core" is left as it is.
                    If StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(Codice_device).ElfOriented Then
                        If Devices_currentdevice_INDEX >= 0 Then
                            Dim Elfname As String = "." & Trim(CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Devices_currentdevice_INDEX)("ELFName")))
                            If Not real_deviceid_string.EndsWith(Elfname) Then
                                real_deviceid_string &= Elfname
                            End If
                        End If
                    End If

                    ' The device key becomes the device-name column of ListaCrp and the name of
                    ' the working subfolder used during conversion.
                    Call AddCRPfile(fullpathid, real_deviceid_string)
                End If

        End Select

        Call gestione_bottoni()

    End Sub

    ''' <summary>
    ''' Empties ListaCrp and resets SequenceNumber to 0, so the next added file may again be either
    ''' HDR or CPT.
    ''' </summary>
    Private Sub clearlist_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles clearlist.Click
        ListaCrp.Rows.Clear()
        Packaging.PackageFile.SequenceNumber = 0
        Call gestione_bottoni()
    End Sub

    ''' <summary>
    ''' Public entry point after construction. CallerName must be set before translation, because
    ''' translation reads the saved folder, history and selected file under that key. The timer is
    ''' enabled last, so F5 polling starts only after loading.
    ''' </summary>
    Public Sub Load2(ByVal id_menu As String)

        CallerName = Trasforma_CallerName(id_menu)
        Call translation()
        InfoLabel.Text = DeviceGridHelper.GetLocalizedMenuText("ToolTip", "F5", Nothing)
        Try
            ' A failure to focus the device grid is only logged.
            ListaDevice.Select()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        MyTimer.Enabled = True
    End Sub

    ''' <summary>
    ''' Writes every ListaCrp row into one package file that the user chooses. Two parallel arrays
    ''' are built from the rows in grid order: full paths from hidden column 0 and device names from
    ''' column 2. WritePackage receives them in that order. An empty list does nothing.
    ''' </summary>
    Private Sub SalvaCrp_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles SalvaCRP.Click
        Dim i As Integer
        Dim OutStr As String
        Dim InStr() As String
        Dim task_column() As String
        Dim defaultFile As String = ""

        If ListaCrp.Rows.Count < 1 Then
            Exit Sub
        End If
        ReDim InStr(ListaCrp.Rows.Count - 1)
        ReDim task_column(ListaCrp.Rows.Count - 1)

        For i = 0 To ListaCrp.Rows.Count - 1
            task_column(i) = CStr(ListaCrp.Rows(i).Cells(2).Value)
            InStr(i) = CStr(ListaCrp.Rows(i).Cells(0).Value)
        Next

        Dim orgfilename As String = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)

        ' SequenceNumber 2 means the list holds CPT entries and is saved as CRP. A value of 1 (HDR
        ' entries), or any other value, saves as HDP.
        Select Case Packaging.PackageFile.SequenceNumber
            Case 2
                OutStr = "CRP"
            Case Else
                OutStr = "HDP"
        End Select

        ' SalvaFile shows the save dialog with OutStr as the extension and the current tree folder
        ' as the start. defaultFile is then used as the chosen path.
        If SalvaFile(AppForms.AppContext.MainFormContainer.frmMDI, defaultFile, DialogTexts.GetText("SAVE_LISTTOFILECRP_TITLE", "STANDARD_SAVE"), "", OutStr, "", orgfilename, False) Then
            If IO.File.Exists(defaultFile) Then
                ' If the file already exists, a Yes/No prompt appears with No as the default. Any
                ' answer but Yes cancels without writing.
                If CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, _
                        MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 25, {defaultFile}) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If
            Packaging.PackageFile.WritePackage(task_column, InStr, defaultFile)

            ' Reloading ListaBin from the current folder makes a package saved there appear in the
            ' list.
            Call LoadChangeBin(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))

            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 220, {defaultFile})

        End If


    End Sub
    ''' <summary>
    ''' Keyboard handling for InfoFile. Enter is swallowed so it does not move the grid row, and Tab
    ''' moves focus to AddToList. The fixed Tab order is ListaBin, InfoFile, AddToList, ListaCrp,
    ''' SalvaCRP, clearlist, ListaDevice.
    ''' </summary>
    Private Sub JumpTab(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles InfoFile.KeyDown

        If eventArgs.KeyCode = System.Windows.Forms.Keys.Return Then
            eventArgs.Handled = True
        End If

        If eventArgs.KeyCode = System.Windows.Forms.Keys.Tab Then
            eventArgs.Handled = True
            AddToList.Select()
        End If
    End Sub

    ''' <summary>
    ''' AddToList is enabled only while InfoFile has rows, so every row change in InfoFile re-runs
    ''' gestione_bottoni.
    ''' </summary>
    Private Sub InfoFile_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles InfoFile.RowsAdded
        Call gestione_bottoni()
    End Sub
    Private Sub InfoFile_RowsRemoved(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles InfoFile.RowsRemoved
        Call gestione_bottoni()
    End Sub

    ''' <summary>
    ''' Fills InfoFile with the content of the file selected in ListaBin. An HDP or CRP package
    ''' gives one row per entry; any other file gives a single row with its full path and the
    ''' selected device name. For non-package files it also fills TargetCalibrations from the memory
    ''' map rows whose ID equals the file extension.
    ''' </summary>
    Private Sub LoadFileInfo()
        ' Static re-entry guard. Clearing and adding InfoFile rows and calling gestione_bottoni
        ' can lead back here through grid events, and a nested call returns at once. Every exit
        ' path resets the guard to False.
        Static FILE_INFO_LOAD_STARTING As Boolean
        Dim index As Integer
        Dim localfile() As String
        Dim realorgfile(0) As String
        If FILE_INFO_LOAD_STARTING Then
            Exit Sub
        End If

        FILE_INFO_LOAD_STARTING = True
        InfoFile.Rows.Clear()
        Try
            ' With no files or no current row, InfoFile stays empty, which disables AddToList.
            If ListaBin.Rows.Count <= 0 OrElse ListaBin.CurrentRow Is Nothing Then
                FILE_INFO_LOAD_STARTING = False
                Exit Sub
            End If

            index = ListaBin.CurrentRow.Index
            If index < 0 Then
                FILE_INFO_LOAD_STARTING = False
                Exit Sub
            End If

            Select Case "." & UCase(GetFileExtWithoutDot(CStr(ListaBin.Rows(index).Cells(1).Value)))
                Case "." & "HDP"
                    ReDim localfile(0)
                    ReDim realorgfile(0)
                    If Packaging.PackageFile.ReadPackage(AppForms.AppContext.MainFormContainer.frmMDI, CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & CStr(ListaBin.Rows(index).Cells(1).Value), localfile, realorgfile, GetTemporaryDirectory()) Then
                        ' One row is added per package entry. Column 0 gets the extracted file
                        ' name, column 1 the stored device name, and hidden column 2 the full
                        ' extracted path in upper case.
                        InfoFile.Rows.Add(UBound(realorgfile) + 1)
                        For j As Integer = 0 To UBound(realorgfile)
                            Dim textst As String = GetFileAndExt(realorgfile(j)).ToUpper
                            InfoFile.Rows(j).Cells(0).Value = textst
                            InfoFile.Rows(j).Cells(1).Value = localfile(j)
                            InfoFile.Rows(j).Cells(2).Value = realorgfile(j).ToUpper
                        Next
                    End If
                Case "." & "CRP"
                    ReDim localfile(0)
                    ReDim realorgfile(0)
                    If Packaging.PackageFile.ReadPackage(AppForms.AppContext.MainFormContainer.frmMDI, CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl) & "\" & CStr(ListaBin.Rows(index).Cells(1).Value), localfile, realorgfile, GetTemporaryDirectory()) Then
                        InfoFile.Rows.Add(UBound(realorgfile) + 1)

                        For j As Integer = 0 To UBound(realorgfile)
                            Dim textst As String = GetFileAndExt(realorgfile(j)).ToUpper
                            InfoFile.Rows(j).Cells(0).Value = textst
                            InfoFile.Rows(j).Cells(1).Value = localfile(j)
                            InfoFile.Rows(j).Cells(2).Value = realorgfile(j).ToUpper

                        Next
                    End If
                ' HDR files, CPT files and all non-package files land here.
                Case Else
                    InfoFile.Rows.Add(1)

                    InfoFile.Rows(0).Cells(0).Value = ListaBin.Rows(index).Cells(1).Value
                    InfoFile.Rows(0).Cells(2).Value = IO.Path.Combine(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl), CStr(ListaBin.Rows(index).Cells(1).Value))

                    ' The device name shown is the DeviceName of the selected device row. For
                    ' ELF-oriented devices a dot and the ELFName are appended, so "DEV" and "core"
                    ' give "DEV.core".
                    Dim Devices_currentdevice_INDEX As Integer = CInt(ListaDevice.SelectedRows(0).Cells("DeviceIndexColumn").Value)
                    Dim currentdevice_name As String = Trim(CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Devices_currentdevice_INDEX)("DeviceName")))

                    If StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(Codice_device).ElfOriented Then
                        currentdevice_name &= "." & Trim(CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Devices_currentdevice_INDEX)("ELFName")))
                    End If

                    Dim filename As String = "." & UCase(GetFileExtWithoutDot(CStr(ListaBin.Rows(index).Cells(1).Value)))
                    ' CRP files have their own case. This check therefore leaves the device column
                    ' empty for HDR and CPT files, and only files that will be converted show a
                    ' device.
                    If filename <> ".CRP" AndAlso filename <> ".HDR" AndAlso filename <> ".CPT" Then
                        InfoFile.Rows(0).Cells(1).Value = currentdevice_name
                    End If
                    ' The target-calibration row is hidden by default. It is shown (height 25)
                    ' only when more than one memory map row matches.
                    Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 0

                    If Not MemoryMap_ds Is Nothing AndAlso MemoryMap_ds.Tables.Count > 0 Then
                        ' The filter is ID = 'EXT' with the upper-cased extension; for "data.abc"
                        ' it is ID = 'ABC'.
                        Dim frd As DataRow() = MemoryMap_ds.Tables("MemoryMap").Select("ID = '" & UCase(GetFileExtWithoutDot(CStr(ListaBin.Rows(index).Cells(1).Value))) & "'")
                        If frd.Length > 0 Then
                            TargetCalibrations.Items.Clear()
                            For jjj As Integer = 0 To frd.Length - 1
                                ' Each item is the extension plus a 1-based number. Str puts a
                                ' space before a positive number, so two matches for ABC give "ABC
                                ' 1" and "ABC 2". The selected index later becomes the target
                                ' calibration index passed to Salva_NK.
                                TargetCalibrations.Items.Add(UCase(GetFileExtWithoutDot(CStr(ListaBin.Rows(index).Cells(1).Value))) & Str(jjj + 1))
                            Next
                            TargetCalibrations.SelectedIndex = 0
                        End If
                        If frd.Length > 1 Then Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 25
                    End If

            End Select
            InfoFile.Refresh()
            Call gestione_bottoni()
        Catch ex As Exception
            ' Any failure inside the block is only logged, and the guard below is still reset.
            SuperDebugPrint(ex.Message)
        End Try
        FILE_INFO_LOAD_STARTING = False
    End Sub

    ''' <summary>
    ''' Adds or replaces one ListaCrp row; localfile is the file path and realorgfile is the device
    ''' name stored in column 2. HDR and CPT files go in as they are. Other files are converted by
    ''' Salva_NK into a working folder, and the produced file is added instead. Rows are matched by
    ''' device name and file name, so the same file for the same device replaces its row in place
    ''' and raises FILEREPLACED instead of FILEADDED.
    ''' </summary>
    Private Sub AddCRPfile(ByVal localfile As String, ByVal realorgfile As String)
        Dim FileCreated As Boolean
        Dim tmpfilename As String = ""

        Select Case "." & UCase(GetFileExtWithoutDot(localfile))
            Case "." & "HDR"
                ' The first HDR sets the list kind to 1. While SequenceNumber is 2 (CPT entries),
                ' an HDR is refused with a message, so one package never mixes the two kinds.
                If Packaging.PackageFile.SequenceNumber = 0 Then Packaging.PackageFile.SequenceNumber = 1
                If Packaging.PackageFile.SequenceNumber = 1 Then
                    Dim ind As Integer = FindRowListCRP(realorgfile, localfile)
                    If ind < 0 Then
                        ind = ListaCrp.Rows.Add(1)
                        ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(localfile)}))
                    Else
                        ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(localfile)}))
                    End If
                    ' Column layout: 0 full path (hidden, read by SalvaCrp), 1 file name, 2 device
                    ' name, 3 MD5 checksum of the file (hidden).
                    ListaCrp.Rows(ind).Cells(2).Value = realorgfile
                    ListaCrp.Rows(ind).Cells(0).Value = localfile
                    ListaCrp.Rows(ind).Cells(1).Value = GetFileAndExt(localfile)
                    ListaCrp.Rows(ind).Cells(3).Value = CalneZa.MessageModule.MessageBoxHelper.Get_MD5_Checksum_for_file(localfile)
                Else
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                End If

            Case "." & "CPT"
                ' Mirror of the HDR case. The first CPT sets the kind to 2, and a list of HDR
                ' entries refuses it.
                If Packaging.PackageFile.SequenceNumber = 0 Then Packaging.PackageFile.SequenceNumber = 2
                If Packaging.PackageFile.SequenceNumber = 2 Then
                    Dim ind As Integer = FindRowListCRP(realorgfile, localfile)
                    If ind < 0 Then
                        ind = ListaCrp.Rows.Add(1)
                        ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(localfile)}))
                    Else
                        ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(localfile)}))
                    End If
                    ListaCrp.Rows(ind).Cells(2).Value = realorgfile
                    ListaCrp.Rows(ind).Cells(0).Value = localfile
                    ListaCrp.Rows(ind).Cells(1).Value = GetFileAndExt(localfile)
                    ListaCrp.Rows(ind).Cells(3).Value = CalneZa.MessageModule.MessageBoxHelper.Get_MD5_Checksum_for_file(localfile)
                Else
                    CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                End If

            Case Else

                ' Conversion needs the device memory map. Without one, the method returns before
                ' touching ListaCrp and also skips the refresh at the end.
                If MemoryMap_ds Is Nothing OrElse MemoryMap_ds.Tables.Count = 0 Then
                    Exit Sub
                End If
                Dim tmpdir As String
                ' Each device name gets its own working subfolder under the temporary directory,
                ' and files with no device share HDPCRPDefaultWorkingDirectory. Doubled
                ' backslashes are collapsed, so a temp path ending in a backslash joined with
                ' "\DEV" keeps a single separator.
                If realorgfile <> "" Then
                    tmpdir = Replace(GetTemporaryDirectory() & "\" & realorgfile, "\\", "\")
                Else
                    tmpdir = Replace(GetTemporaryDirectory() & "\HDPCRPDefaultWorkingDirectory", "\\", "\")
                End If
                SafeMakeDir(tmpdir)
                Dim binary_datalocation_for_rld As Boolean = False
                Dim formato_binary_code As Integer = 1
                ' The two values as they stand after this call decide whether a text-to-binary
                ' step is needed. Both are also passed on to Salva_NK.
                ProgrammingConstants.ClassifyCalibrationFile(localfile, binary_datalocation_for_rld, formato_binary_code)
                ' Only when both conditions hold is the table first converted to tmp.bin in the
                ' temporary directory. A failed conversion shows a message and adds nothing.
                ' Otherwise the source file itself is the input.
                If binary_datalocation_for_rld And ECTCalibrationMethods.CalibrationASCIIFormatOrXML(localfile) Then
                    tmpfilename = GetTemporaryDirectory() & "\tmp.bin"
                    SostituisciStringa(tmpfilename, "\\", "\")
                    If Not ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(localfile, tmpfilename) Then
                        CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 219, Nothing)
                        Exit Sub
                    End If
                Else
                    tmpfilename = localfile
                End If

                ' identify the target calibrations
                Dim targetcalibrationsselected_index As Integer = 0

                ' Index 0 is used unless TargetCalibrations offers more than one item and has a
                ' selection. Reading the combo is guarded, and any error keeps 0.
                Try
                    If TargetCalibrations.Items.Count > 1 Then
                        If TargetCalibrations.SelectedIndex >= 0 Then targetcalibrationsselected_index = TargetCalibrations.SelectedIndex
                    End If
                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try

                Dim path_orig_file, pure_filename_orig_file, filesuffix As String
                path_orig_file = ""
                pure_filename_orig_file = ""
                filesuffix = ""
                ' Splits the source path into folder, bare name and suffix. Salva_NK also receives
                ' these three parts.
                dividi_nome_file(localfile, path_orig_file, pure_filename_orig_file, filesuffix)

                ' The output name sits inside the working folder. With working folder T\DEV, name
                ' "data" and suffix "abc", it is T\DEV\data_abc.xxx.
                Dim completefilename As String = tmpdir & "\" & pure_filename_orig_file & "_" & filesuffix & ".xxx"

                Dim FilenameArray = New List(Of String)
                ' Salva_NK converts from tmpfilename using the memory map and the device path. A
                ' row is added only on success. The kind comes from the extension of
                ' completefilename after the call: HDR and CPT are handled, and any other
                ' extension adds nothing.
                If ConfigLocations.ProgramManager.Salva_NK(AppForms.AppContext.MainFormContainer.frmMDI, False, 0, MemoryMap_ds, _
                                Is_simulation, mNodoDevicePercorso, tmpfilename, path_orig_file, pure_filename_orig_file, filesuffix, "", completefilename, FileCreated, FilenameArray, True, binary_datalocation_for_rld, formato_binary_code, targetcalibrationsselected_index, CInt(StartupModule.CrpOutputEnabled), False) Then

                    Select Case "." & UCase(GetFileExtWithoutDot(completefilename))
                        Case "." & "HDR"
                            ' The same kind check as for direct HDR files, applied to the produced
                            ' file.
                            If Packaging.PackageFile.SequenceNumber = 0 Then Packaging.PackageFile.SequenceNumber = 1
                            If Packaging.PackageFile.SequenceNumber = 1 Then
                                Dim ind As Integer = FindRowListCRP(realorgfile, completefilename)
                                If ind < 0 Then
                                    ind = ListaCrp.Rows.Add(1)
                                    ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(completefilename)}))
                                Else
                                    ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(completefilename)}))
                                End If
                                ListaCrp.Rows(ind).Cells(2).Value = realorgfile
                                ListaCrp.Rows(ind).Cells(0).Value = completefilename
                                ListaCrp.Rows(ind).Cells(1).Value = GetFileAndExt(completefilename)
                                ListaCrp.Rows(ind).Cells(3).Value = CalneZa.MessageModule.MessageBoxHelper.Get_MD5_Checksum_for_file(completefilename)
                            Else
                                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                            End If

                        Case "." & "CPT"
                            If Packaging.PackageFile.SequenceNumber = 0 Then Packaging.PackageFile.SequenceNumber = 2
                            If Packaging.PackageFile.SequenceNumber = 2 Then

                                Dim ind As Integer
                                ' When HdpCrpIncludeDeviceNameEnabled is 1, rows are keyed by
                                ' device and file name. Otherwise the device name is dropped, so
                                ' the same produced file name from different devices replaces a
                                ' single row with an empty device column.
                                If StartupModule.HdpCrpIncludeDeviceNameEnabled = 1 Then
                                    ind = FindRowListCRP(realorgfile, completefilename)
                                Else
                                    ind = FindRowListCRP("", completefilename)
                                End If

                                If ind < 0 Then
                                    ind = ListaCrp.Rows.Add(1)
                                    ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEADDED", {System.IO.Path.GetFileName(completefilename)}))
                                Else
                                    ConfigLocations.RaiseUserInfoEvent(Me, DeviceGridHelper.GetLocalizedMenuText(Me.Name, "FILEREPLACED", {System.IO.Path.GetFileName(completefilename)}))
                                End If
                                If StartupModule.HdpCrpIncludeDeviceNameEnabled = 1 Then
                                    ListaCrp.Rows(ind).Cells(2).Value = realorgfile
                                Else
                                    ListaCrp.Rows(ind).Cells(2).Value = ""
                                End If

                                ListaCrp.Rows(ind).Cells(0).Value = completefilename
                                ListaCrp.Rows(ind).Cells(1).Value = GetFileAndExt(completefilename)
                                ListaCrp.Rows(ind).Cells(3).Value = CalneZa.MessageModule.MessageBoxHelper.Get_MD5_Checksum_for_file(completefilename)
                            Else
                                CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 170, Nothing)
                            End If
                    End Select

                End If
        End Select

        ' The refresh and scrollbar correction run after every kind except the early exits above.
        ListaCrp.Refresh()
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaCrp)

    End Sub

    ''' <summary>
    ''' Returns the index of the first ListaCrp row whose device name (column 2) and file name
    ''' (column 1) equal realfile and the name part of fullpathid, ignoring case; it returns -1 if
    ''' none match. Empty cells read as "", so a blank realfile matches rows with no device name.
    ''' </summary>
    Private Function FindRowListCRP(ByVal realfile As String, ByVal fullpathid As String) As Integer
        Dim filename As String
        Dim rowC As System.Windows.Forms.DataGridViewRow
        FindRowListCRP = -1

        For Each rowC In ListaCrp.Rows
            With rowC
                filename = Convert.ToString(.Cells(2).Value).ToUpper
                If filename = realfile.ToUpper And Convert.ToString(.Cells(1).Value).ToUpper = GetFileAndExt(fullpathid).ToUpper Then
                    FindRowListCRP = .Index
                    Exit For
                End If
            End With
        Next

    End Function

    ''' <summary>
    ''' Rebuilds ListaBin from the folder in index, which holds a directory path. Files are listed
    ''' by extension: first each distinct extension from memory map rows with ToDeviceVia 2, then
    ''' .HDR, .CPT, .CRP and .HDP. The saved sort is then reapplied and InfoFile is reloaded for the
    ''' new current row. With an empty path, only InfoFile is reloaded, and it stays empty.
    ''' </summary>
    Private Sub LoadChangeBin(ByVal index As String)
        Dim directoryname As String = ""

        ListaBin.Enabled = False
        Try
            ListaBin.Rows.Clear()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
        ' Tag 0 tells gestione_bottoni that no file name was restored, so it moves to the second
        ' row.
        ListaBin.Tag = 0
        ListaBin.Enabled = True
        InfoFile.Rows.Clear()
        If index = "" Then
            LoadFileInfo()
            Exit Sub
        End If
        Dim listfile() As String

        ReDim listfile(-1)

        If Not MemoryMap_ds Is Nothing AndAlso MemoryMap_ds.Tables.Count > 0 Then

            ' Str puts a leading space before 2, so the filter reads "ToDeviceVia= 2".
            Dim frd As DataRow() = MemoryMap_ds.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2)))

            Dim ListStringExt As New List(Of String)()

            For i As Integer = 0 To frd.Length - 1
                directoryname = "." & CStr(frd(i)("ID"))
                ' ListStringExt lists each extension only once, even when several memory map rows
                ' share an ID.
                If Not (ListStringExt.Contains(directoryname)) Then
                    If Directory.Exists(index) Then
                        ' The pattern is "*" plus the dotted ID; ID ABC lists *.ABC.
                        listfile = Directory.GetFiles(index, "*" & directoryname)
                    End If
                    If (listfile.Length > 0) Then
                        For j As Integer = 0 To listfile.Length - 1
                            addbin(System.IO.Path.GetFileName(listfile(j)), IO.File.GetLastWriteTime(listfile(j)), New IO.FileInfo(listfile(j)).Length)
                        Next
                    End If
                    ListStringExt.Add(directoryname)
                End If
            Next i
        End If

        'add hdr file
        directoryname = ".HDR"

        If Directory.Exists(index) Then
            listfile = Directory.GetFiles(index, "*" & directoryname)
        End If
        If (listfile.Length > 0) Then
            For j As Integer = 0 To listfile.Length - 1
                addbin(System.IO.Path.GetFileName(listfile(j)), IO.File.GetLastWriteTime(listfile(j)), New IO.FileInfo(listfile(j)).Length)
            Next
        End If

        'add cpt file
        directoryname = ".CPT"

        If Directory.Exists(index) Then
            listfile = Directory.GetFiles(index, "*" & directoryname)
        End If
        If (listfile.Length > 0) Then
            For j As Integer = 0 To listfile.Length - 1
                addbin(System.IO.Path.GetFileName(listfile(j)), IO.File.GetLastWriteTime(listfile(j)), New IO.FileInfo(listfile(j)).Length)
            Next
        End If

        'add .crp file
        directoryname = ".CRP"

        If Directory.Exists(index) Then
            listfile = Directory.GetFiles(index, "*" & directoryname)
        End If
        If (listfile.Length > 0) Then
            For j As Integer = 0 To listfile.Length - 1
                addbin(System.IO.Path.GetFileName(listfile(j)), IO.File.GetLastWriteTime(listfile(j)), New IO.FileInfo(listfile(j)).Length)
            Next
        End If

        'add .hdp file
        directoryname = ".HDP"

        If Directory.Exists(index) Then
            listfile = Directory.GetFiles(index, "*" & directoryname)
        End If
        If (listfile.Length > 0) Then
            For j As Integer = 0 To listfile.Length - 1
                addbin(System.IO.Path.GetFileName(listfile(j)), IO.File.GetLastWriteTime(listfile(j)), New IO.FileInfo(listfile(j)).Length)
            Next
        End If

        ' The sort order saved by ListaBin_Sorted under CallerName is applied after filling, so
        ' rows appear in that order whatever the listing order above.
        DeviceGridHelper.RestoreSortSettings(CallerName, ListaBin, 1)
        ListaBin.Refresh()
        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaBin)
        LoadFileInfo()
    End Sub


    ''' <summary>
    ''' Loads the device at path percorso. MemoryMap_ds is replaced with a new data set filled from
    ''' the device XML, and on success the device code is read from it. Codice_device changes only
    ''' on a successful read. b_SkipConversion is set from the ChildrenCount of deviceindex whether
    ''' or not the read succeeded.
    ''' </summary>
    Private Sub carica_settaggi_device(ByVal percorso As String, ByVal deviceindex As Integer)
        Dim b_port, b_multipleid As Boolean
        Dim ChildrenCount As Integer

        mNodoDevicePercorso = percorso
        ' The previous data set is disposed before it is replaced.
        If MemoryMap_ds IsNot Nothing Then MemoryMap_ds.Dispose()
        MemoryMap_ds = New DataSet

        If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, MemoryMap_ds, percorso, b_port, 0, False, False, 0, 0, True, b_multipleid, False, False) Then
            Dim device_code As String = ""
            DevicePropertyLoader.LoadDeviceProperties(MemoryMap_ds, b_multipleid, mNodoDevicePercorso, device_code)
            Codice_device = device_code
        End If

        ChildrenCount = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceindex)("ChildrenCount"))

        b_SkipConversion = (ChildrenCount <= 0)

    End Sub

    ''' <summary>
    ''' Runs on close for each selected device row. A parent row clears b_SkipConversion and returns
    ''' at once. A leaf row has its callback menu state reset and its settings reloaded. The memory
    ''' map is disposed only when the loop runs to the end.
    ''' </summary>
    Private Sub cancel_search_update_functions()
        For Each row As System.Windows.Forms.DataGridViewRow In ListaDevice.SelectedRows
            Dim selectedrowindex As Integer = row.Index
            Dim deviceindex As Integer = CInt(ListaDevice.Rows(selectedrowindex).Cells("DeviceIndexColumn").Value)
            Dim real_file_fullpath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, selectedrowindex)
            If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceindex)("ChildrenCount")) > 0 Then
                b_SkipConversion = False
                Exit Sub
            End If
            ConfigLocations.ResetCallbackMenuBack(CallerName, "Device", real_file_fullpath, StartupModule.SharedData.GetIdUnicoDaRiga(deviceindex))
            carica_settaggi_device(real_file_fullpath, deviceindex)
        Next
        If MemoryMap_ds IsNot Nothing Then MemoryMap_ds.Dispose()
    End Sub


    ''' <summary>
    ''' Initial setup, called from Load2. It builds the columns of ListaBin, ListaCrp and InfoFile
    ''' with localized headers and resets the package kind and serial start. It then loads the
    ''' device tree, restores the saved folder, history and selected file, and finally re-enables
    ''' the controls. The four input controls stay disabled while loading so that their change
    ''' handlers, which check Enabled, do not reload partway through.
    ''' </summary>
    Private Sub translation()
        Dim cnt As Integer
        Dim index, deviceindex, ChildrenCount As Integer
        Dim MyFolderitem As String = ""

        Layout_InfoFile_TargetCalibration.RowStyles(1).Height = 0
        Carico_lingua_form(DialogTexts.AppMenuFile, StartupModule.LanguageCode, Me, Me.Name, False)
        AppForms.AppContext.MainFormContainer.frmMDI.Title.Text = DeviceGridHelper.GetLocalizedMenuText("frmMainMenu", "HDRCRPmenu", Nothing)
        BusyIndicator.Stop()

        ' ListaBin column 0 is hidden; file names are in column 1, which the other methods read.
        ListaBin.Columns.Add("0", "0")
        ListaBin.Columns(0).Visible = False
        ListaBin.Columns.Add("1", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        ListaBin.Columns.Add("2", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DATE", Nothing))
        ListaBin.Columns.Add("3", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_SIZE", Nothing))
        ListaBin.ColumnHeadersVisible = True
        ListaBin.Rows.Clear()

        ' ListaCrp layout used throughout: 0 full path (hidden); 1 file name (fill weight 50); 2
        ' device name (35, shown when HdpCrpShowDeviceNameEnabled is 1); 3 MD5 (15, hidden). The
        ' weights set each visible column's share of the width.
        ListaCrp.Columns.Add(Convert.ToString(0), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        ListaCrp.Columns(0).Visible = False
        ListaCrp.Columns(0).DisplayIndex = 0
        ListaCrp.Columns.Add(Convert.ToString(1), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILE_NAME", Nothing))
        ListaCrp.Columns(Convert.ToString(1)).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(Convert.ToString(1)).FillWeight = 50
        ListaCrp.Columns(1).Visible = True
        ListaCrp.Columns(1).DisplayIndex = 1
        ListaCrp.Columns.Add(Convert.ToString(2), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing))
        ListaCrp.Columns(Convert.ToString(2)).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(Convert.ToString(2)).FillWeight = 35
        ListaCrp.Columns(2).Visible = (StartupModule.HdpCrpShowDeviceNameEnabled = 1)
        ListaCrp.Columns(2).DisplayIndex = 2
        ListaCrp.Columns.Add(Convert.ToString(3), "MD5")
        ListaCrp.Columns(Convert.ToString(3)).AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        ListaCrp.Columns(Convert.ToString(3)).FillWeight = 15
        ListaCrp.Columns(3).Visible = False
        ListaCrp.Columns(3).DisplayIndex = 3
        ListaCrp.ColumnHeadersVisible = True
        ListaCrp.Rows.Clear()

        InfoFile.Columns.Add("0", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_FILES", Nothing))
        InfoFile.Columns.Add("1", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing))
        InfoFile.Columns.Add("2", DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_COMPLETE_FILE_PATH", Nothing))
        InfoFile.Columns(1).Visible = (StartupModule.HdpCrpShowDeviceNameEnabled = 1)
        InfoFile.Columns(2).Visible = False
        InfoFile.ColumnHeadersVisible = True
        InfoFile.Rows.Clear()

        ' The list starts empty, so the first added file decides between HDR and CPT.
        Packaging.PackageFile.SequenceNumber = 0
        ConfigLocations.ProgramManager.LastSerialNumberStart = 0

        ListaDevice.Enabled = False
        TreeDirectoryControl.Enabled = False
        indirizzo.Enabled = False
        ListaBin.Enabled = False

        'The devices
        StartupModule.SharedData.CaricaListDeviceInExpandableDataGridView(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, MainMenuNotifier.ProgrammerMessageManagerName(), ListaDevice, 0, _
            DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_NAME", Nothing), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_ACTIVE", Nothing), DeviceGridHelper.GetLocalizedMenuText("Common", "COLUMN_DEVICE_DESCRIPTION", Nothing), _
            New String() {"NewKernel"}, New Object() {False}, False, Nothing)

        ' Leaf devices (ChildrenCount 0 or less) are shown only when their NewKernel flag is True,
        ' and parent rows always stay visible. Hidden rows are then removed from the grid.
        For cnt = 0 To ListaDevice.Rows.Count - 1
            deviceindex = CInt(ListaDevice.Rows(cnt).Cells("DeviceIndexColumn").Value)

            ChildrenCount = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceindex)("ChildrenCount"))

            If ChildrenCount = 0 Or ChildrenCount < 0 Then
                ListaDevice.Rows(cnt).Visible = CBool(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceindex)("NewKernel"))
            Else
                ListaDevice.Rows(cnt).Visible = True
            End If
        Next
        Call StartupModule.SharedData.EliminaNodiRigheInvisibili(ListaDevice)

        Call CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)

        Dim turnOn As List(Of String)

        ' Restores the last folder and, when present, the folder history into the indirizzo combo.
        If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "Directory", False) <> "" Then
            MyFolderitem = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "Directory", False)
            If StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "DirectoryH", False) <> "" Then
                turnOn = ConnectionManager.StringaToStringList(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "DirectoryH", False), "")
                ConnectionManager.FillPathHistory(indirizzo, turnOn)
            End If
        End If

        ProgrammingConstants.SelectDeviceRow(ListaDevice, CallerName, "Device")
        ' With no devices, a message is shown and the device state is cleared. The method then
        ' returns with the grids, tree and box still disabled.
        If ConfigLocations.CountRows(ListaDevice) = 0 Then
            CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, DialogTexts.AppMenuFile, DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 99, Nothing)
            Call aggiorna_pathdevice_and_carica_chiavi_device()
            Exit Sub
        End If

        ' Makes sure a row is selected: the first displayed row is selected when none is. The
        ' current cell then moves to ValueColumn of the current row, or of row 0.
        If ListaDevice.SelectedRows.Count = 0 Then
            If ListaDevice.FirstDisplayedScrollingRowIndex >= 0 Then
                ListaDevice.Rows(ListaDevice.FirstDisplayedScrollingRowIndex).Selected = True
            End If
        End If

        index = DeviceGridHelper.FindCurrentRowIndex(ListaDevice)

        If index < 0 Then
            If ListaDevice.Rows.Count > 0 Then
                index = 0
            End If
        End If

        If index >= 0 Then
            Try
                ListaDevice.CurrentCell = ListaDevice.Rows(index).Cells("ValueColumn")
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If


        ' Folder strings of two characters or fewer are ignored. A saved folder that no longer
        ' exists falls back to c:\, and the box is then validated against the tree.
        If MyFolderitem <> "" Then
            If Len(MyFolderitem) > 2 Then
                Try
                    If Directory.Exists(MyFolderitem) Then
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, MyFolderitem)
                        indirizzo.Text = MyFolderitem
                    Else
                        CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, "c:\")
                        indirizzo.Text = "c:\"
                        MyFolderitem = indirizzo.Text
                    End If

                    validazione_indirizzo()

                Catch ex As Exception
                    SuperDebugPrint(ex.Message)
                End Try
            End If
        End If

        ' Loads the selected device (memory map, code and conversion flag) and fills ListaBin for
        ' it.
        Call aggiorna_pathdevice_and_carica_chiavi_device()

        LoadChangeBin(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))

        ' Reselects the saved file by name in column 1. Tag then holds the name as a String, which
        ' gestione_bottoni keeps instead of moving to row 1. If the name is gone and there is more
        ' than one row, row 0 is chosen.
        Dim BinStr As String = Trim(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "ListaBinSelectedName", False))

        If BinStr <> "" Then
            Dim findrow As Integer
            If CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(ListaBin, BinStr, 1, findrow) Then
                ListaBin.CurrentCell = ListaBin.Rows(findrow).Cells(1)
                ListaBin.Tag = BinStr
                CalneZa.MessageModule.MessageBoxHelper.SelectRowByValue(ListaBin, BinStr, 1, findrow)
            Else
                If ListaBin.Rows.Count > 1 Then
                    findrow = 0
                    BinStr = CStr(ListaBin.Rows(findrow).Cells(1).Value)
                    ListaBin.CurrentCell = ListaBin.Rows(findrow).Cells(1)
                    ListaBin.Tag = BinStr
                End If
            End If
        End If


        CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
        ListaDevice.Enabled = True
        TreeDirectoryControl.Enabled = True
        indirizzo.Enabled = True
        ListaBin.Enabled = True
        Call gestione_bottoni()
        Call LoadFileInfo()

    End Sub

    ''' <summary>
    ''' ListaDevice keys: Enter is swallowed, and Tab moves focus to the folder tree.
    ''' </summary>
    Private Sub frmCRPManager_KeyDown(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ListaDevice.KeyDown
        If eventArgs.KeyCode = Windows.Forms.Keys.Enter Then
            eventArgs.Handled = True
        End If
        If eventArgs.KeyCode = Windows.Forms.Keys.Tab Then
            eventArgs.Handled = True
            TreeDirectoryControl.Select()
        End If
    End Sub


    Private Sub ListaDevice_NodeCollapsed(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsedEventArgs) Handles ListaDevice.NodeCollapsed
        CollapsedNodeNow = False
        Cursor = Windows.Forms.Cursors.Default
        Enabled = True
    End Sub

    ''' <summary>
    ''' The whole control is disabled with a wait cursor while a node collapses. NodeCollapsed
    ''' restores it.
    ''' </summary>
    Private Sub ListaDevice_NodeCollapsing(ByVal sender As Object, ByVal e As AdvancedDataGridView.CollapsingEventArgs) Handles ListaDevice.NodeCollapsing
        CollapsedNodeNow = True
        Me.Enabled = False
        Cursor = Windows.Forms.Cursors.WaitCursor
    End Sub

    ''' <summary>
    ''' Selection changes made while ListaDevice is disabled, such as those in translation and
    ''' gestione_bottoni, are ignored. Changes made by the user reload the device and its file list.
    ''' </summary>
    Private Sub ListaDevice_SelectionChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles ListaDevice.SelectionChanged

        If ListaDevice.Enabled = True Then

            Call aggiorna_pathdevice_and_carica_chiavi_device()
            Try
                ListaDevice.Select()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
            DeviceGridHelper.AttachGridAndApply(ListaDevice)

        End If
    End Sub

    ''' <summary>
    ''' Syncs the device state with the selected ListaDevice row. A parent row (ChildrenCount &gt;
    ''' 0), or no selection, clears the device path, memory map, code and conversion flag, so
    ''' non-package files cannot be added. A leaf row loads its device file. ListaBin is then
    ''' rebuilt, because its extensions come from the memory map.
    ''' </summary>
    Private Sub aggiorna_pathdevice_and_carica_chiavi_device()
        Dim i As Integer
        Dim index As Integer = -1


        If ListaDevice.SelectedRows.Count > 0 Then
            index = ListaDevice.SelectedRows(0).Index
            ListaDevice.SelectedRows(0).Selected = True
        End If


        If index >= 0 Then
            i = CInt(ListaDevice.Rows(index).Cells("DeviceIndexColumn").Value)
            If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(i)("ChildrenCount")) > 0 Then
                mNodoDevicePercorso = ""
                MemoryMap_ds = Nothing
                Codice_device = ""
                b_SkipConversion = False
            Else
                Dim selectedrowindex As Integer = ListaDevice.SelectedRows(0).Index
                Dim real_file_fullpath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, selectedrowindex)
                Call carica_settaggi_device(real_file_fullpath, i)
            End If

        Else
            mNodoDevicePercorso = ""
            MemoryMap_ds = Nothing
            Codice_device = ""
            b_SkipConversion = False
        End If

        Call gestione_bottoni()
        Call LoadChangeBin(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))

    End Sub

    ''' <summary>
    ''' Polls F5 on each tick while CheckDev returns False. GetAsyncKeyState is nonzero when the key
    ''' is down or was pressed since the last poll, and the press is passed on through
    ''' MainMenuNotifier.FlagSeven.
    ''' </summary>
    Private Sub MyTimer_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyTimer.Tick
        If CheckDev() = False Then
            If MainFormController.GetAsyncKeyState(Keys.F5) <> 0 Then
                SuperDebugPrint("F5 premuto")
                MainMenuNotifier.FlagSeven = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves settings and refreshes button states. It stores the current folder and its history and
    ''' forces at most one selected row in ListaDevice. It also makes sure a file is current in
    ''' ListaBin and saves it. Finally it enables clearlist and SalvaCRP when ListaCrp has rows, and
    ''' AddToList when InfoFile has rows.
    ''' </summary>
    Private Sub gestione_bottoni()
        ' Static re-entry guard. Selection and grid changes made below raise events that call back
        ' here, and a nested call does nothing.
        Static control_button_status As Boolean
        Dim i, index As Integer
        Dim PathList As String

        If control_button_status Then

        Else
            control_button_status = True

            ' Buttons start disabled and are re-enabled at the end from the grid contents.
            AddToList.Enabled = False
            SalvaCRP.Enabled = False
            clearlist.Enabled = False

            '------------------------------------------------------------------

            ProgrammingConstants.ClearSettings(CallerName, "Device")

            Dim s As String = indirizzo.Text

            ' The current box text is stored as Directory and added to the DirectoryH history. The
            ' history is written back and reloaded into the combo.
            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "Directory", s, False, False)

            Dim ff As List(Of String) = ConnectionManager.AddPathToHistory(StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "DirectoryH", False), s)
            Dim f As String = ConnectionManager.JoinPathHistory(ff)

            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "DirectoryH", f, False, False)
            ConnectionManager.FillPathHistory(indirizzo, ff)


            If ListaDevice.Rows.Count > 0 Then
                ' Disabling ListaDevice while rows are deselected keeps
                ' ListaDevice_SelectionChanged from reloading the device.
                ListaDevice.Enabled = False
                If ListaDevice.SelectedRows.Count = 0 Then
                    i = -1
                Else
                    i = ListaDevice.SelectedRows(0).Index
                End If
                ' Falls back to the grid's current row when no selected row is found or the chosen
                ' row is not selected. Every other row is then deselected.
                If i < 0 Then
                    i = DeviceGridHelper.FindCurrentRowIndex(ListaDevice)
                End If
                If i >= 0 Then
                    If Not ListaDevice.Rows(i).Selected Then
                        i = DeviceGridHelper.FindCurrentRowIndex(ListaDevice)
                    End If
                End If
                Dim j As Integer
                For j = 0 To ListaDevice.Rows.Count - 1
                    If j <> i Then
                        If ListaDevice.Rows(j).Selected Then ListaDevice.Rows(j).Selected = False
                    End If
                Next
                If i >= 0 Then ListaDevice.Rows(i).Selected = True
                CorreggiRappresentazioneVerticalScrollBarDataGridView(ListaDevice)
                ListaDevice.Enabled = True
                If ListaBin.Rows.Count > 1 Then

                    ' After the reset in LoadChangeBin Tag is 0, and the second row is selected. A
                    ' file name in Tag is a String and keeps the restored file, even when Val reads
                    ' it as 0.
                    If Not TypeOf ListaBin.Tag Is String AndAlso CDbl(Val(ListaBin.Tag)) = 0 Then
                        Try
                            ListaBin.CurrentCell = ListaBin.Rows(1).Cells(1)
                            ListaBin.Tag = 1
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                        End Try

                    End If

                    Dim currentNodeName As String
                    currentNodeName = CStr(ListaBin.Tag)

                    StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ConfigLocations.UserFileName, CallerName, "ListaBin", currentNodeName, False, False)
                End If
                ' Val reads a numeric Tag as its number. It reads a file-name Tag as 0 unless the
                ' name starts with digits; "12cal.abc" gives 12.
                index = CInt(Val(ListaBin.Tag))
                If index < ListaBin.Rows.Count Then
                    PathList = CStr(ListaBin.Rows(index).Cells(1).Value)
                End If
            End If

            If ListaCrp.Rows.Count > 0 Then
                clearlist.Enabled = True
                SalvaCRP.Enabled = True
            Else
                clearlist.Enabled = False
                SalvaCRP.Enabled = False
            End If
            If InfoFile.Rows.Count > 0 Then
                AddToList.Enabled = True
            Else
                AddToList.Enabled = False
            End If

            control_button_status = False
        End If
    End Sub

    ''' <summary>
    ''' Appends one ListaBin row: the name in column 1, the last-write time as yyyy/MM/dd HH:mm in
    ''' column 2, and the size in column 3. Str adds a leading space, so 1024 bytes appears as "
    ''' 1024 Byte". Failures are only logged.
    ''' </summary>
    Private Sub addbin(ByVal NomeFile As String, ByVal data As Date, ByVal size As Long)
        Try
            Dim nodeIndex As Integer = ListaBin.Rows.Add(1)

            ListaBin.Rows(nodeIndex).Cells(1).Value = NomeFile
            ListaBin.Rows(nodeIndex).Cells(2).Value = VB6_Formatxx(data, "yyyy/MM/dd HH:mm")
            ListaBin.Rows(nodeIndex).Cells(3).Value = Str(size) & " Byte"
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Shutdown, called by the host. It stops the main form's file watcher and disables the inputs
    ''' so their events stop. It saves device state through cancel_search_update_functions and turns
    ''' MainTime back on if it was off. CloseMe is raised last.
    ''' </summary>
    Public Sub ChiusuraControllo()

        AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False
        indirizzo.Enabled = False
        TreeDirectoryControl.Enabled = False
        ListaDevice.Enabled = False

        cancel_search_update_functions()

        If Not AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled Then
            AppForms.AppContext.MainFormContainer.frmMDI.MainTime.Enabled = True
        End If


        RaiseEvent CloseMe()
    End Sub


    Private Sub ListaBin_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles ListaBin.KeyDown
        If eventArgs.KeyCode = Windows.Forms.Keys.Enter Then
            eventArgs.Handled = True
        End If
        If eventArgs.KeyCode = Windows.Forms.Keys.Tab Then
            eventArgs.Handled = True
            InfoFile.Select()
        End If
    End Sub

    ''' <summary>
    ''' The file-name column uses the full path from hidden column 0 as its tooltip.
    ''' </summary>
    Private Sub ListaCrp_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles ListaCrp.CellFormatting
        If e.ColumnIndex = 1 Then
            If Not e.Value Is Nothing Then
                ListaCrp.Rows(e.RowIndex).Cells(e.ColumnIndex).ToolTipText = CStr(ListaCrp.Rows(e.RowIndex).Cells(0).Value)
            End If
        End If

    End Sub

    Private Sub ListaCrp_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListaCrp.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            e.Handled = True
        End If
        If e.KeyCode = Windows.Forms.Keys.Tab Then
            e.Handled = True
            SalvaCRP.Select()
        End If
    End Sub

    Private Sub AddToList_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles AddToList.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Tab Then
            e.Handled = True
            ListaCrp.Select()
        End If
    End Sub


    Private Sub SalvaCRP_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles SalvaCRP.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Tab Then
            e.Handled = True
            clearlist.Select()
        End If
    End Sub

    Private Sub clearlist_keydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles clearlist.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Tab Then
            e.Handled = True
            Try
                ListaDevice.Select()
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Enter in the folder box: an existing folder is selected in the tree and loaded. The box is
    ''' then validated, and it turns red if it does not match the tree.
    ''' </summary>
    Private Sub indirizzo_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles indirizzo.KeyDown
        If indirizzo.Enabled = True Then
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                If Directory.Exists(indirizzo.Text) Then
                    If CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, indirizzo.Text) Then
                        ChangeDirectory(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
                    End If
                End If
                validazione_indirizzo()
            End If
        End If

    End Sub
    ''' <summary>
    ''' While the box is enabled, leaving it with text that differs from the tree path puts the tree
    ''' path back. The box therefore does not keep a folder that was never applied.
    ''' </summary>
    Private Sub indirizzo_LostFocus1(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.LostFocus

        If indirizzo.Enabled = True Then
            If indirizzo.Text.ToUpper <> CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
                indirizzo.Text = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl)

                validazione_indirizzo()
            End If
        End If

    End Sub

    Private Sub indirizzo_KeyDown1(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles indirizzo.Validated
        If indirizzo.Enabled = True Then
            validazione_indirizzo()
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the box matches the tree path, ignoring case. On a match the box turns
    ''' white and the main form's file watcher is pointed at that folder; its events are turned off
    ''' while Path changes and back on afterwards. On a mismatch the box turns red and the watcher
    ''' is left as it was.
    ''' </summary>
    Public Function validazione_indirizzo() As Boolean
        If indirizzo.Text.ToUpper = CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl).ToUpper Then
            indirizzo.BackColor = System.Drawing.Color.White
            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = False
            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().Path = CalneZa.ProcessAndWindowModule.LocalProgramPath(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
            AppForms.AppContext.MainFormContainer.frmMDI.MyFileSystemWatcher().EnableRaisingEvents = True
            Return True
        Else
            indirizzo.BackColor = System.Drawing.Color.Red
            Return False
        End If
    End Function

    ''' <summary>
    ''' Every change of the current file reloads InfoFile, and focus then returns to ListaBin.
    ''' </summary>
    Private Sub ListaBin_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaBin.SelectionChanged
        LoadFileInfo()
        ListaBin.Focus()
    End Sub


    ''' <summary>
    ''' Designer setup runs first, then the directory tree is initialized. All four grids take their
    ''' row template height from StartupModule.WriteRetryCount.
    ''' </summary>
    Public Sub New()
        ' Aggiunta chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Inizializzazioni aggiunte dopo la chiamata a InitializeComponent()

        CalneZa.MessageModule.MessageBoxHelper.InitializeDirectoryTree(TreeDirectoryControl)

        ListaDevice.RowTemplate.Height = StartupModule.WriteRetryCount
        ListaBin.RowTemplate.Height = StartupModule.WriteRetryCount
        InfoFile.RowTemplate.Height = StartupModule.WriteRetryCount
        ListaCrp.RowTemplate.Height = StartupModule.WriteRetryCount

    End Sub


    Private Sub ListaDevice_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListaDevice.MouseUp
        DeviceGridHelper.ShowGridContextMenu(ListaDevice, e)
    End Sub

    ''' <summary>
    ''' Saves the sort under CallerName; LoadChangeBin reapplies it after each reload.
    ''' </summary>
    Private Sub ListaBin_Sorted(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListaBin.Sorted
        DeviceGridHelper.SaveSortSettings(CallerName, ListaBin)
    End Sub

    Private Sub TreeDirectoryControl_BeforeExpand(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridBeforeExpandEventArgs) Handles TreeDirectoryControl.BeforeExpand
        CalneZa.MessageModule.MessageBoxHelper.HandleBeforeExpand(sender, e)
    End Sub

    ''' <summary>
    ''' Activating a tree cell loads that folder.
    ''' </summary>
    Private Sub TreeDirectoryControl_CellActivated(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.SuperGrid.GridCellActivatedEventArgs) Handles TreeDirectoryControl.CellActivated
        ChangeDirectory(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
    End Sub

    ''' <summary>
    ''' Switches to the folder in index. It shows the folder in the box and validates it, which
    ''' points the watcher at it when it matches the tree. It then rebuilds ListaBin and InfoFile
    ''' and refreshes the buttons and the tree. Disabling the tree also guards against re-entry: a
    ''' call while it is disabled returns at once, so events raised during the reload cannot start a
    ''' second switch.
    ''' </summary>
    Private Sub ChangeDirectory(ByVal index As String)
        If TreeDirectoryControl.Enabled = False Then Exit Sub
        TreeDirectoryControl.Enabled = False

        indirizzo.Text = index

        validazione_indirizzo()

        LoadChangeBin(index)
        Call gestione_bottoni()

        CalneZa.MessageModule.MessageBoxHelper.RefreshDirectoryTree(TreeDirectoryControl)
        TreeDirectoryControl.Enabled = True
        Try

            TreeDirectoryControl.Focus()

        Catch ex As Exception
            SuperDebugPrint(ex.Message)
        End Try


    End Sub

    Private Sub TreeDirectoryControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TreeDirectoryControl.KeyDown
        CalneZa.MessageModule.MessageBoxHelper.HandleTreeKeyDown(sender, e)
    End Sub

    ''' <summary>
    ''' When the tree becomes visible, it reselects the folder shown in the box.
    ''' </summary>
    Private Sub TreeDirectoryControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeDirectoryControl.VisibleChanged
        If TreeDirectoryControl.Visible Then
            CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, indirizzo.Text)
        End If

    End Sub

    ''' <summary>
    ''' Picking a folder from the history list loads it if it exists and the tree can select it; the
    ''' box is validated either way. Changes made while the box is disabled, as during translation,
    ''' are ignored.
    ''' </summary>
    Private Sub indirizzo_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles indirizzo.SelectedValueChanged
        If indirizzo.Enabled = True Then

            Dim combo As System.Windows.Forms.ComboBox = CType(sender, System.Windows.Forms.ComboBox)
            If combo.SelectedIndex < 0 Then
                Exit Sub
            End If
            Dim s As String = CStr(combo.Items(combo.SelectedIndex))
            If Directory.Exists(s) Then
                If CalneZa.MessageModule.MessageBoxHelper.SelectPath(TreeDirectoryControl, s) Then
                    ChangeDirectory(CalneZa.MessageModule.MessageBoxHelper.GetTreePath(TreeDirectoryControl))
                End If
            End If
            validazione_indirizzo()
        End If
    End Sub

    Private Sub TreeDirectoryControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeDirectoryControl.Click

    End Sub

    Private Sub ListaBin_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles ListaBin.CellContentClick

    End Sub

    Private Sub InfoFile_CellContentClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles InfoFile.CellContentClick

    End Sub

End Class
End Namespace
