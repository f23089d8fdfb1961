' Creates devices from the installation's template, sets device passwords, imports descriptors and
' ELF files, counts open calibration items and checks devices before an ASAP2 export. Most work
' goes through SharedVars.ECTDevicesXMLClassObj, which resolves device names and indices to paths
' and reads and writes device datasets. A device is loaded by index as an ECTDevice and disposed
' afterwards. Inputs such as ValidateFileName, AddDescriptorFile and Asap2ExportDeviceFileName
' come from CommandLineOptions, and results go back there (OperationSucceeded,
' DeviceValidationResult). After a file is added on disk, the device list is reloaded before the
' file's index is looked up. Several messages and follow-up steps are skipped when
' SharedVars.SlaveMode is set.
Imports System.Diagnostics.CodeAnalysis
Imports DevComponents.DotNetBar.SuperGrid
Imports DorroLio
Imports DorroLio.ASAPExportModule
Imports DorroLio.IxdeLioSharedFunctionsModule
Imports DorroLio.ECTDevicesLoadModule
Imports DorroLio.ECTDeviceUILanguageManager
Imports DorroLio.ECTDeviceValidationModule
Imports DorroLio.ECTDeviceChangeNotification
#If SecurityOption = 1 Then
Imports Remotable32AgentStartStop
#Else
Imports Remotable32AgentInterface
#End If
Imports RemoteDeviceManagementInterface
Imports ECTSCLibrary2
Imports CalneZa
Imports CalneZa.CommonModuleAC
Imports CalneZa.EvneZa
Imports IxdeLio
Imports IxdeLio.Generico
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.IO

Namespace DeviceManagement
''' <summary>
''' Most state here is the global SharedVars and CommandLineOptions, not parameters, so the order of
''' calls that set those values matters.
''' </summary>
Friend Module DeviceFileOperations
    ''' <summary>
    ''' Restituisce True se il device è stato creato con successo, False se invece l'utente ha annullato o c'è stato un errore
    ''' </summary>
    ''' <param name="deviceName">Nome del device</param>
    Public Function TryCreateDevice(ByRef deviceName As String, Optional ByVal customAddress As Byte = 0, Optional ByVal multiDeviceFolder As String = "") As Boolean
        ' Builds a new device file from the template. It gets a name, asking for one when
        ' deviceName is empty, and an address, asking for one when customAddress is 0. It writes
        ' the template with a CAN id derived from the address to the device's main file, validates
        ' the new device and can copy it into multiDeviceFolder. It returns False on cancel, on an
        ' existing folder for a supplied name, or on a file error. The validation result does not
        ' change the return value; it is left in CommandLineOptions.DeviceValidationResult.
        Dim devnome As String = ""
        Dim cancelpressed As Boolean
        Dim full_anyform_sourcedevice_path As String
        Dim full_anyform_destinationDevice_path As String
        Dim full_source_root_Microsofttemplateprogram As String
        ' Without the template nothing can be created, so message 40 shows its path (not in slave
        ' mode) and the function stops.
        full_source_root_Microsofttemplateprogram = EvneZa.GET_Directory_Installation_ECT("") & "\templates\template.XML"
        If Not IO.File.Exists(full_source_root_Microsofttemplateprogram) Then
            If Not SharedVars.SlaveMode Then Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 40, New String() {full_source_root_Microsofttemplateprogram})
            Return False
        End If
        ' fullpath is both the file read below and a path the new device must not resolve to.
        Dim fullpath As String
        fullpath = full_source_root_Microsofttemplateprogram
        Dim customaddressX As Byte
        If deviceName = "" Then
            Do
                ' Input box 7 is prefilled with the previous attempt, so a rejected name comes
                ' back for editing; an empty answer or cancel ends creation with False.
                devnome = Trim(UCase(Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 7, New String() {}, devnome, "", cancelpressed, False)))
                If devnome = "" Or cancelpressed Then
                    Return False
                End If
                ' deviceName is ByRef, so the caller gets the trimmed, upper-cased name. If the
                ' user cancels after a rejected attempt, it still holds that attempt.
                deviceName = devnome
                ' The first path is used as the device's folder (tested, searched and created
                ' below); the second is the full path of the main device file the template is
                ' written to.
                full_anyform_sourcedevice_path = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromStringa(devnome)
                full_anyform_destinationDevice_path = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(devnome)
                ' A valid name whose folder does not yet exist is accepted at once. Otherwise the
                ' loop repeats when the name is invalid, when it resolves to the template file
                ' itself (compared ignoring case), or when the existing folder already holds
                ' NAME*.XML or NAME.DDB. An existing folder with none of those files is accepted
                ' and reused.
                If IO.Directory.Exists(full_anyform_sourcedevice_path) = False And IsValidDeviceName(devnome) Then
                    ' Leaving the loop here is required. The loop test calls Directory.GetFiles on
                    ' this folder, which throws when the folder does not exist; an invalid name
                    ' repeats the loop before that call.
                    Exit Do
                End If
            Loop While IsValidDeviceName(devnome) = False OrElse UCase(fullpath) = UCase(full_anyform_destinationDevice_path) OrElse (IO.Directory.GetFiles(full_anyform_sourcedevice_path, devnome & "*.XML").Length > 0 Or IO.Directory.GetFiles(full_anyform_sourcedevice_path, devnome & ".DDB").Length > 0)
        Else
            ' With a supplied name there is no prompt, and any existing folder for that name makes
            ' creation fail.
            devnome = deviceName
            Try
                full_anyform_sourcedevice_path = SharedVars.ECTDevicesXMLClassObj.GetDevice_Path_FromStringa(devnome)
                full_anyform_destinationDevice_path = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainDevice_CompleteFormFullPath_FromUnknown(devnome)
                If (IO.Directory.Exists(full_anyform_sourcedevice_path)) Then
                    Return False
                End If
            Catch ex As Exception
                ' Errors while resolving the paths are only logged; the caller just sees False.
                SuperDebugPrint(ex.Message)
                Return False
            End Try
        End If
        ' A customAddress of 0 means none was given, so the user is asked with input box 8, which
        ' is given the characters 0-9, x, X and A-F. The loop repeats until
        ' GetOfflineAddressFromContent reports success with a value from 1 to 255, which then fits
        ' the Byte.
        If customAddress = 0 Then
            devnome = "" 'azzero il nome device in modo che alla prossima richiesta venga preimpostato invece che con campione come segue con il nome del device, che si è appena inserito
            Do While True
                devnome = Trim(UCase(Filtered_Gestione_InputBox(SharedVars, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, 8, New String() {}, devnome, "0123456789xXABCDEF", cancelpressed, False)))
                If devnome = "" Or cancelpressed Then
                    Return False
                Else
                    Dim str_error_or_ok As String = ""
                    Dim offline_address As ULong
                    If (GetOfflineAddressFromContent(False, devnome, str_error_or_ok, offline_address)) Then
                        ' Zero, values of 256 or more, and text the parser rejects all re-prompt,
                        ' prefilled with the last text typed.
                        If offline_address > 0 And offline_address < 256 Then
                            customaddressX = CByte(offline_address)
                            Exit Do
                        End If
                    End If
                End If
            Loop
        Else
            customaddressX = customAddress
        End If
        ' CreateDirectory also succeeds when the folder already exists, which the name loop above
        ' can allow.
        Try
            ' Create full path to file
            IO.Directory.CreateDirectory(full_anyform_sourcedevice_path)
            Dim DS As New DataSet
            Dim multidevice_isvariant As Boolean
            Dim devencrypted As Boolean
            Dim vistobasedevice As Boolean
            ' The device file is written only when the template reads successfully. A failed read
            ' writes nothing, and the method still goes on to the list reload below.
            If SharedVars.ECTDevicesXMLClassObj.MyRead_GENERAL_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, 1, SharedVars.MyAlterParameter, DS, fullpath, vistobasedevice, multidevice_isvariant, devencrypted) Then
                DS.DataSetName = deviceName
                Dim rigCtr As Integer
                rigCtr = 0
                ' The CAN id in row 0 is eight times the address, in hex with a 0x prefix: address
                ' 16 gives 128, stored as "0x80", and the largest address, 255, gives "0x7F8".
                ' Byte times the Integer literal 8 is computed as Integer, so the product cannot
                ' overflow.
                DS.Tables("CAN_Id").Rows(rigCtr).Item("ToEcu_App_CAN_Id") = "0x" & Hex(customaddressX * 8)
                vistobasedevice = False
                SharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO_DIRECT(SharedVars.MyRemotableDatabaseManagementInterfaceObj, DS, full_anyform_destinationDevice_path, False, vistobasedevice, "", False, "", False, False)
            End If
            DS.Dispose()
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            ' Any failure creating the folder, reading or writing is shown as message 31 with the
            ' exception text (not in slave mode) and ends with False.
            If Not SharedVars.SlaveMode Then Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 31, New String() {vbCrLf & ex.Message})
            Return False
        End Try
        Dim dt As DataTable
        ' The device list is reloaded from disk before GetDevice_MainIndex looks up the new file
        ' by its path. A negative index skips validation.
        dt = SharedVars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, ApplicationState.GlobalState.GetDeviceListWindowName(), False, False, True)
        Dim device_index As Integer
        device_index = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(full_anyform_destinationDevice_path)
        If Not device_index < 0 Then
            Dim loadinbackground As Boolean = False
            Using currentDevice As New ECTDevice(SharedVars, loadinbackground, device_index)
                If currentDevice.Loaded Then
                    Dim device_basename As String
                    device_basename = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(device_index)
                    ' Validation runs only when the entry found at that index has the requested
                    ' base name, compared ignoring case.
                    If device_basename.ToUpper = deviceName.ToUpper Then
                        Dim mybasedevice As New ElfClass
                        Dim displayerror As Boolean = False
                        Dim devicetoreload As Boolean = False
                        Dim modifieddevice As Boolean = False
                        ' CurrentDevicePath is set only for the validation call and cleared
                        ' afterwards.
                        CommandLineOptions.CurrentDevicePath = full_anyform_destinationDevice_path
                        CommandLineOptions.DeviceValidationResult = SimpleDatabaseValidation(SharedVars, currentDevice, mybasedevice, displayerror, devicetoreload, modifieddevice)
                        CommandLineOptions.CurrentDevicePath = ""
                    End If
                End If
            End Using
        End If
        'inclusione nei multidevice
        If multiDeviceFolder <> "" Then
            ' A file of the same name in multiDeviceFolder is deleted first, because File.Copy
            ' without overwrite throws when the target exists. A copy error returns False even
            ' though the device itself has already been created.
            Try
                If IO.File.Exists(multiDeviceFolder & "\" & Path.GetFileName(full_anyform_destinationDevice_path)) Then
                    IO.File.Delete(multiDeviceFolder & "\" & Path.GetFileName(full_anyform_destinationDevice_path))
                End If
                IO.File.Copy(full_anyform_destinationDevice_path, multiDeviceFolder & "\" & Path.GetFileName(full_anyform_destinationDevice_path))
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return False
            End Try
        End If
        ' Also reached when the template read or the validation failed.
        Return True
    End Function

    ''' <summary>
    ''' Saves the device at deviceIndex with a password, asking for it twice to confirm when
    ''' devicePassword is empty; a negative index does nothing. After the save, outside slave mode,
    ''' an encrypted device triggers a list refresh, reload requests to the open views and a message
    ''' counting open calibration items.
    ''' </summary>
    Public Sub SetDevicePassword(ByVal deviceIndex As Integer, Optional ByVal devicePassword As String = "")
        If deviceIndex >= 0 Then
            Dim deviceopened As Boolean
            ' The load flag is the inverse of slave mode, as in ImportDeviceDescriptor.
            deviceopened = Not SharedVars.SlaveMode
            Dim OLDdevice As New ECTDevice(SharedVars, deviceopened, deviceIndex)
            If (OLDdevice.Loaded) Then
                OLDdevice.GetDevicePropertiesMACRO()
                Dim password As String = devicePassword
                If password = "" Then
                    ' The first prompt repeats while the answer is empty, and RTrim removes
                    ' trailing spaces. Cancel leaves the loop with an empty password.
                    Do
                        Dim inputBoxSettings As New CalneZa.CommonModuleAC.FrmCustomInputBox_var_type With {
                          .Prompt = "Input password:",
                          .titolo = "Password",
                          .default_Renamed = password,
                          .defaultLength = Len(password),
                          .cancel = False,
                          .multiline = False,
                          .ParolaMode = True
                      }
                        Dim CustomInputBox As New CalneZa.frmCustomInputBox With {
                           .frmCustomInputBox_var = inputBoxSettings
                       }
                        Dim scalemulti As Single = ECTSCLibrary2.ScreenInfo.GetScreenBasedMultiplier(CustomInputBox)
                        CustomInputBox.CaricoValori(Nothing, "", scalemulti)
                        CType(CustomInputBox, Form).ShowDialog()
                        password = RTrim(CustomInputBox.frmCustomInputBox_var.Risultato)
                        Dim cancel_var As Boolean = CustomInputBox.frmCustomInputBox_var.cancel
                        CustomInputBox.Dispose()
                        If cancel_var Then
                            password = ""
                            Exit Do
                        End If
                        If password <> "" Then
                            Exit Do
                        End If
                    Loop
                    If password <> "" Then
                        Dim password2 As String = ""
                        ' The confirmation prompt repeats, prefilled with the last confirmation
                        ' typed, until it equals the first entry. A mismatch shows a fixed English
                        ' message, and cancel clears the password.
                        Do
                            Dim inputBoxSettings As New CalneZa.CommonModuleAC.FrmCustomInputBox_var_type With {
                         .Prompt = "Input password again:",
                         .titolo = "Password",
                         .default_Renamed = password2,
                         .defaultLength = Len(password2),
                         .cancel = False,
                         .multiline = False,
                         .ParolaMode = True
                     }
                            Dim CustomInputBox As New CalneZa.frmCustomInputBox With {
                           .frmCustomInputBox_var = inputBoxSettings
                       }
                            Dim scalemulti As Single = ECTSCLibrary2.ScreenInfo.GetScreenBasedMultiplier(CustomInputBox)
                            CustomInputBox.CaricoValori(Nothing, "", scalemulti)
                            CType(CustomInputBox, Form).ShowDialog()
                            password2 = RTrim(CustomInputBox.frmCustomInputBox_var.Risultato)
                            Dim cancel_var As Boolean = CustomInputBox.frmCustomInputBox_var.cancel
                            CustomInputBox.Dispose()
                            If cancel_var Then
                                password = ""
                                Exit Do
                            End If
                            If password2 = password Then
                                Exit Do
                            End If
                            MsgBox("Passwords do not match!", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "!")

                        Loop
                    End If
                    ' When either prompt is cancelled devicePassword becomes empty, and the save
                    ' below still runs with that value.
                    devicePassword = password
                End If

                ' Runs only for a loaded device. The user can still stop it in
                ' SaveDeviceWithPassword.
                SaveDeviceWithPassword(deviceIndex, devicePassword, OLDdevice)

            End If
            ' Disposed explicitly rather than through Using; this also happens when loading
            ' failed.
            OLDdevice.Dispose()
            If Not SharedVars.SlaveMode Then
                Dim databaseIsEncrypted As Boolean = False
                Dim databaseIsCompressed As Boolean = False
                ' The encryption state is read back from the device list after the save, and only
                ' an encrypted device leads to the refresh and reload requests. The display reload
                ' is sent only for the main device.
                SharedVars.ECTDevicesXMLClassObj.GetDevice_IsEncrypted(deviceIndex, databaseIsEncrypted, databaseIsCompressed)
                If databaseIsEncrypted Then
                    RefreshDeviceList(False, False, True)
                    If SharedVars.ECTDevicesXMLClassObj.GetDevice_IsMain(deviceIndex) Then
                        ReloadRequest_To_Display()
                    End If
                    ReloadRequest_To_Calibration()
                    ReloadRequest_To_Memory()
                    ReloadRequest_To_Oscilloscope()

                    Dim NumberofOpenedVariables As Integer
                    Dim NumberofOpenedCategories As Integer
                    Dim TotalNumbercategories As Integer
                    ' The three counts go to message 77 as strings in this order: open variables,
                    ' open categories, then breakpoint references with no open shared axis.
                    CountOpenCalibrationItems(deviceIndex, NumberofOpenedVariables, NumberofOpenedCategories, TotalNumbercategories)
                    Dim openVars As String = NumberofOpenedVariables
                    Dim catVars As String = NumberofOpenedCategories
                    Dim axVars As String = TotalNumbercategories

                    Dim valMsg As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.OkOnly, 77, New String() {openVars, catVars, axVars})

                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Before writing, the device is checked for calibration variables that are open while closed
    ''' in the memory map. When that check returns False, message 110 lists them one per line and
    ''' asks Yes/No with No as the default; No returns without saving. The write's success goes to
    ''' CommandLineOptions.OperationSucceeded.
    ''' </summary>
    Private Sub SaveDeviceWithPassword(ByVal deviceIndex As Integer, ByVal devicePassword As String, ByVal device As ECTDevice)
        Dim messageVAR As New List(Of String)
        If Not device.CheckIfThereAreOpenCalibrationVariablesButClosedVariablesInMemorymap(messageVAR) Then
            Dim valMsg As MsgBoxResult = Filtered_Gestione_MsgBox(SharedVars.CurrentForm, SharedVars.extern_DialogIsActive, SharedVars.ApplicationMenu, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, 110, New String() {Join(messageVAR.ToArray, System.Environment.NewLine)})
            If valMsg = vbNo Then
                Return
            End If
        End If
        Dim VooltVersion_Updated As Boolean = False
        Dim NewCrypted As Boolean = False, NewCompressed As Boolean = False
        CommandLineOptions.OperationSucceeded = SharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, device.DeviceDataSet, deviceIndex, True, True, devicePassword, VooltVersion_Updated, NewCrypted, NewCompressed)
        ' The encryption and compression flags reported by the write are stored for the index, and
        ' the devices XML is saved, whether or not the write succeeded.
        SharedVars.ECTDevicesXMLClassObj.SetdatabaseIsEncrypted(deviceIndex, NewCrypted, NewCompressed)
        SharedVars.ECTDevicesXMLClassObj.SaveDevicesXML(SharedVars.MyRemotableDatabaseManagementInterfaceObj)
    End Sub

    ''' <summary>
    ''' Loads the device by index and hands it to ValidateAndImportDescriptor; a device that fails
    ''' to load gives False. Using disposes the device in both cases.
    ''' </summary>
    Public Function ImportDeviceDescriptor(ByVal deviceIndex As Integer) As Boolean
        Dim ritorno As Boolean
        ritorno = False
        Dim loadinbackground As Boolean
        loadinbackground = Not SharedVars.SlaveMode
        Using myDevice As New ECTDevice(SharedVars, loadinbackground, deviceIndex)
            If myDevice.Loaded Then
                ritorno = ValidateAndImportDescriptor(deviceIndex, myDevice)
            Else
                ritorno = False
            End If
        End Using

        Return ritorno

    End Function

    ''' <summary>
    ''' Validation must pass before the descriptor named by CommandLineOptions.AddDescriptorFile is
    ''' imported. The device is then validated again with the same base device and flags.
    ''' </summary>
    Private Function ValidateAndImportDescriptor(ByVal deviceIndex As Integer, ByVal device As ECTDevice) As Boolean
        Dim ri As Boolean = False
        Dim basedevice As New ElfClass
        Dim displayerror As Boolean = False
        Dim devicetoreload As Boolean = False
        Dim modifieddevice As Boolean = False
        Dim ris As Boolean = SimpleDatabaseValidation(SharedVars, device, basedevice, displayerror, devicetoreload, modifieddevice)

        If ris Then
            Using myDescrittore As New ECTDescriptor(SharedVars, device)
                ri = myDescrittore.ImportaDescrittore(device, basedevice, CommandLineOptions.AddDescriptorFile, False)
                Dim ris2 As Boolean = SimpleDatabaseValidation(SharedVars, device, basedevice, displayerror, devicetoreload, modifieddevice)
            End Using

            ' Saved after the descriptor object is disposed, and also when ImportaDescrittore
            ' returned False.
            device.SimpleDeviceDatabaseSave(False, SharedVars.extern_TraslationsAreCollapsed)
            ' When CheckFileFilePath is set, the saved device file is copied there under its own
            ' name, replacing any earlier copy. Copy errors are only logged and do not change the
            ' result.
            If CommandLineOptions.CheckFileFilePath <> "" Then
                Dim fullpathofsource As String
                fullpathofsource = SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(deviceIndex)
                If IO.File.Exists(fullpathofsource) Then
                    Try
                        If IO.File.Exists(CommandLineOptions.CheckFileFilePath & "\" & Path.GetFileName(fullpathofsource)) Then
                            IO.File.Delete(CommandLineOptions.CheckFileFilePath & "\" & Path.GetFileName(fullpathofsource))
                        End If
                        IO.File.Copy(fullpathofsource, CommandLineOptions.CheckFileFilePath & "\" & Path.GetFileName(fullpathofsource))
                    Catch ex As Exception
                        SuperDebugPrint(ex.Message)
                    End Try
                End If
            End If

        End If
        ' False when the validation fails (nothing imported) or the descriptor file can't be read.
        Return ri

    End Function

    ''' <summary>
    ''' Reads the device file at deviceIndex, with any multi-device suffix removed from its path.
    ''' Only whether the read succeeded is kept, in OperationSucceeded; the dataset is then
    ''' disposed.
    ''' </summary>
    Public Sub ReadDeviceMacro(ByVal deviceIndex As Integer)
        Dim dataSet1 As New DataSet
        Dim cancel_open As Boolean
        Dim return_with_checksum_error As Boolean = False
        Dim return_with_Tooling_error_healed As Boolean = False
        Dim Interminate_changes_in_actual_calibration As Boolean = False
        Dim return_with_integrity_error_restored As Boolean = False
        Dim oldmessage As String = ""
        CommandLineOptions.OperationSucceeded = SharedVars.ECTDevicesXMLClassObj.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, dataSet1, SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(deviceIndex)), cancel_open, Interminate_changes_in_actual_calibration, return_with_integrity_error_restored, oldmessage, False, return_with_checksum_error, return_with_Tooling_error_healed, True, True)
        dataSet1.Dispose()
    End Sub

    ''' <summary>
    ''' Validates the device named by CommandLineOptions.ValidateFileName and adds 1 to errorCount
    ''' when validation fails. When ValidateSecondFileName is an .ELF file, the ELF is first copied
    ''' beside the devices and a source file bound to it is made if missing; validation then runs on
    ''' that file instead.
    ''' </summary>
    Public Sub ImportElfFile(ByRef errorCount As Integer)
        Dim cancel_open As Boolean = False
        If CommandLineOptions.ValidateSecondFileName <> "" And Path.GetExtension(CommandLineOptions.ValidateSecondFileName).ToUpper = ".ELF" Then
            ' cancel_open is True only on this path, and it reaches SimpleDatabaseValidation below
            ' as its fifth argument.
            cancel_open = True
            Dim myindex As Integer
            ' With a negative base index, ValidateFileName is left unchanged and validation runs
            ' on the original file.
            myindex = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseIndex(CommandLineOptions.ValidateFileName)
            If Not myindex < 0 Then
                Dim DeviceBaseNaME As String
                Dim DeviceBaseFullNAMEinBaseform As String
                DeviceBaseNaME = SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(myindex)
                DeviceBaseFullNAMEinBaseform = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainDevice_BaseFormFullPath_FromUnknown(DeviceBaseNaME)

                Dim mydirname As String = IO.Path.GetDirectoryName(DeviceBaseFullNAMEinBaseform)
                ' The ELF name as the device list keeps it (upper case); its file is ELF\<name>.ELF in the
                ' devices' folder (the one holding the device's folder), where the validation reads it.
                Dim elfName As String = UCase(IO.Path.GetFileNameWithoutExtension(CommandLineOptions.ValidateSecondFileName))

                Dim destElfFile_FullPath As String = IO.Path.Combine(IO.Path.GetDirectoryName(mydirname), "ELF", elfName & ".ELF")
                ' The full paths are compared ignoring case so an ELF file already in the devices' ELF
                ' folder is not copied onto itself. Copy errors are ignored.
                If IO.Path.GetFullPath(CommandLineOptions.ValidateSecondFileName).ToUpper <> IO.Path.GetFullPath(destElfFile_FullPath).ToUpper Then
                    Try
                        ' The ELF folder is created if needed, and the copy overwrites an older
                        ' ELF of the same name.
                        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(destElfFile_FullPath))
                        IO.File.Copy(CommandLineOptions.ValidateSecondFileName, destElfFile_FullPath, True)
                    Catch ex As Exception
                    End Try
                End If

                'Se il source code non esiste
                Dim destSrcFile_FullPath As String = IO.Path.Combine(mydirname, DeviceBaseNaME & "." & elfName) & ".XML"
                ' The ELF-bound source file is BASE.ELFNAME.XML in the device's folder: base name
                ' ABC with fw.elf gives ABC.FW.XML. It is built only when missing. The original is
                ' copied to a temp file, read, given the ELF name in ELFData row 0 and written in
                ' place. The result is copied to the new name, and the original is then restored
                ' from the temp copy.
                If Not IO.File.Exists(destSrcFile_FullPath) Then
                    Dim tmpfile As String = System.IO.Path.GetTempFileName()
                    Try
                        IO.File.Copy(CommandLineOptions.ValidateFileName, tmpfile, True)
                    Catch ex As Exception
                    End Try
                    Dim DS As New DataSet
                    Dim vistobasedevice As Boolean
                    Dim modified As Boolean
                    Dim devencrypted As Boolean
                    Dim databaseissequred As Boolean
                    Dim integrityrestored As Boolean
                    Dim comment As String = ""
                    SharedVars.ECTDevicesXMLClassObj.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, DS, SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(CommandLineOptions.ValidateFileName), vistobasedevice, databaseissequred, integrityrestored, comment, False, modified, devencrypted, False, True)
                    DS.Tables("ELFData").Rows(0).Item("ELFName") = elfName
                    ' Written in place (modified holds the encryption flag read): through the list an ELF
                    ' device's index names its main source file, whose base form X.XML the write deletes.
                    SharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO_DIRECT(SharedVars.MyRemotableDatabaseManagementInterfaceObj, DS, CalneZa.ProcessAndWindowModule.LocalProgramPath(CommandLineOptions.ValidateFileName), modified, vistobasedevice, "", False, "", False, False)
                    DS.Dispose()
                    IO.File.Copy(CommandLineOptions.ValidateFileName, destSrcFile_FullPath, True)
                    ' Restoring from the temp copy returns ValidateFileName to its content before
                    ' the ELF name was written.
                    IO.File.Copy(tmpfile, CommandLineOptions.ValidateFileName, True)
                    Try
                        IO.File.Delete(tmpfile)
                    Catch ex As Exception

                    End Try
                    Dim dt As DataTable
                    ' Reloaded so the new BASE.ELFNAME.XML file has an index when
                    ' GetDevice_MainIndex looks it up below.
                    dt = SharedVars.ECTDevicesXMLClassObj.LoadDeviceListDataTableFromFileAndAddMultiDevice(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, ApplicationState.GlobalState.GetDeviceListWindowName(), False, False, True)
                End If
                ' From here ValidateFileName is the ELF-bound file, whether it was just built or
                ' already existed.
                CommandLineOptions.ValidateFileName = destSrcFile_FullPath
            End If
        End If

        ' If no index is found or the device does not load, DeviceValidationResult keeps its
        ' previous value, and errorCount is updated from that value.
        Dim device_index As Integer
        device_index = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(CommandLineOptions.ValidateFileName)
        If Not device_index < 0 Then
            Dim loadinbackground As Boolean = False
            Using currentDevice As New ECTDevice(SharedVars, loadinbackground, device_index)
                If currentDevice.Loaded Then
                    Dim mybasedevice As New ElfClass
                    Dim titolo As String = Determina_titolo_filedialog(SharedVars, "OPEN_ELF_TITLE", "STANDARD_OPEN")
                    Dim msgElfErrTitle As String
                    msgElfErrTitle = IxdeLioSharedFunctionsModule.VoceDiDatabaseMenu(SharedVars, "frmDeviceEditor", "LISTTITLE_FIXED_ERRORS", Nothing)
                    Dim displayerror As Boolean = False
                    Dim devicetoreload As Boolean = False
                    CommandLineOptions.DeviceValidationResult = SimpleDatabaseValidation(SharedVars, currentDevice, mybasedevice, displayerror, cancel_open, devicetoreload)
                End If
            End Using
        End If
        ' errorCount accumulates failed validations across calls; a passing validation adds
        ' nothing.
        If CommandLineOptions.DeviceValidationResult Then
            errorCount = errorCount + 0
        Else
            errorCount = errorCount + 1
        End If
    End Sub

    ''' <summary>
    ''' Only a successful ResetMainDevice refreshes the list and sends Reset_Main_Device_Request.
    ''' </summary>
    Public Sub ResetMainDeviceAndRefresh(ByVal deviceInterface As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal deviceIndex As Integer)
        If SharedVars.ECTDevicesXMLClassObj.ResetMainDevice(deviceInterface, deviceIndex) Then
            RefreshDeviceList(False, False, True)
            Reset_Main_Device_Request(4)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the device grid on FrmDeviceList, filtered by the text in its search box, and
    ''' passes the three flags unchanged to MacroAggiornaListaDevice. The grid is hidden during the
    ''' rebuild and shown again afterwards.
    ''' </summary>
    Public Sub RefreshDeviceList(ByVal firstOption As Boolean, ByVal secondOption As Boolean, ByVal thirdOption As Boolean)
        My.Forms.FrmDeviceList.ListaDeviceSuperGrid.Visible = False
        My.Forms.FrmDeviceList.ListaDeviceSuperGrid.Refresh()
        Dim Elencocolonne As List(Of String)
        ' With ShowDeviceProperties the grid gets 14 columns: the five basic ones, the App and Ker
        ' id, bit-rate and line columns, and VersionColumn. Otherwise it gets only the five basic
        ' columns.
        If CommandLineOptions.ShowDeviceProperties Then
            Elencocolonne = New List(Of String) From {
                "ValueColumn",
                "DeviceVersionColumn",
                "ActiveColumn",
                "EncryptionColumn",
                "DescriptionColumn",
                "ToECU_IDAppColumn",
                "IDAppColumn",
                "BitRateAppColumn",
                "LineAppColumn",
                "ToECU_IDKerColumn",
                "IDKerColumn",
                "BitRateKerColumn",
                "LineKerColumn",
                "VersionColumn"
            }
        Else
            Elencocolonne = New List(Of String) From {
                "ValueColumn",
                "DeviceVersionColumn",
                "ActiveColumn",
                "EncryptionColumn",
                "DescriptionColumn"
            }
        End If
        SharedVars.ECTDevicesXMLClassObj.MacroAggiornaListaDevice(ApplicationState.GlobalState.GetDeviceListWindowName(), My.Forms.FrmDeviceList.ListaDeviceSuperGrid, SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.CommonMenu, SharedVars.Extern_LinguaSel, False, My.Forms.FrmDeviceList.SearchTextBox.Text, Elencocolonne, SharedVars.MyAlterParameter, My.Forms.FrmDeviceList.Cursor, firstOption, secondOption, thirdOption, ECTConst.SoftwareCategory.Undefined, New VersionModule.MyVersion(0, 0, 0, 0))
        My.Forms.FrmDeviceList.ListaDeviceSuperGrid.Refresh()
        My.Forms.FrmDeviceList.ListaDeviceSuperGrid.Visible = True
        My.Forms.FrmDeviceList.ListaDeviceSuperGrid.Refresh()
        SharedVars.ECTDevicesXMLClassObj.IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(My.Forms.FrmDeviceList.ListaDeviceSuperGrid)
    End Sub

    ''' <summary>
    ''' Returns 0 when the device named by Asap2ExportDeviceFileName passes every check and
    ''' ExportASAP2 is called. Otherwise it returns an error code: 1001 when the device is not in
    ''' the list, 1009 when subgroup names are not unique, 1011 for invalid names in the language
    ''' column, and 1010 for invalid ASAP names. Each check loads the device afresh in its own Using
    ''' block.
    ''' </summary>
    Public Function ExportAsap2Device() As Integer
        Dim messaggioerrore As Integer
        messaggioerrore = 0
        Dim ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name As Boolean
        Dim L As String
        Dim settingFound As Boolean = False
        ' Each of the three ASAP2 user settings is on only when its text, trimmed, is exactly "1";
        ' any other text turns it off. settingFound is not consulted.
        L = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceDisplayIdentifierWithASAP3Name", settingFound)
        If L.Trim = "1" Then
            ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name = True
        Else
            ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name = False
        End If
        Dim ASAP2_ExportEven_on_Replace_Name_With_ASAP3Name As Boolean
        settingFound = False
        L = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceNameWithASAP3Name", settingFound)
        If L.Trim = "1" Then
            ASAP2_ExportEven_on_Replace_Name_With_ASAP3Name = True
        Else
            ASAP2_ExportEven_on_Replace_Name_With_ASAP3Name = False
        End If
        Dim ASAP2_ExportEven_on_Replace_related_channel_with_label_if_missing As Boolean
        settingFound = False
        L = SharedVars.ECTDevicesXMLClassObj.Carica_Settaggi(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyAlterParameter, SharedVars.extern_UserName, "ASAP2", "ReplaceRelatedChannelWithLabelIfMissing", settingFound)
        If L.Trim = "1" Then
            ASAP2_ExportEven_on_Replace_related_channel_with_label_if_missing = True
        Else
            ASAP2_ExportEven_on_Replace_related_channel_with_label_if_missing = False
        End If


        ' An Asap2ExportLanguage of -1 means no language was given, so the selected language is
        ' used. The language also picks the name column checked below: language 2 gives
        ' "VarNameL2".
        If CommandLineOptions.Asap2ExportLanguage = -1 Then
            CommandLineOptions.Asap2ExportLanguage = SharedVars.extern_Selected_Language
        End If

        Dim IncompatibleDuplicateSubgroupIDList As New List(Of IncompatibleDuplicateSubGroupIDClass)

        Dim Cumulativo_Device_Index As Integer
        Cumulativo_Device_Index = SharedVars.ECTDevicesXMLClassObj.GetDevice_MainIndex(CommandLineOptions.Asap2ExportDeviceFileName)
        If Cumulativo_Device_Index >= 0 Then
            Using CumulativeDevice As New ECTDevice(SharedVars, False, Cumulativo_Device_Index)
                If Not CheckIfSubGroupsNamesAreUnique(SharedVars.extern_UltimoIndicelingua, CumulativeDevice, IncompatibleDuplicateSubgroupIDList) Then
                    messaggioerrore = 1009
                End If

            End Using
            ' The language name column is checked only when display identifiers are not replaced
            ' by ASAP names. The ASAPName column is checked when either replacement is on. Codes
            ' are overwritten in order, so a later failure wins: when both the 1009 and 1010
            ' checks fail, the result is 1010.
            If Not ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name Then
                Using CumulativeDevice As New ECTDevice(SharedVars, False, Cumulativo_Device_Index)
                    If Not CheckIfAllAsap2ExportableVariablesHaveValidNames(CumulativeDevice, "VarNameL" & CommandLineOptions.Asap2ExportLanguage) Then
                        messaggioerrore = 1011
                    End If
                End Using
            End If
            If ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name Or ASAP2_ExportEven_on_Replace_Name_With_ASAP3Name Then
                Using CumulativeDevice As New ECTDevice(SharedVars, False, Cumulativo_Device_Index)
                    If Not CheckIfAllAsap2ExportableVariablesHaveValidNames(CumulativeDevice, "ASAPName") Then
                        messaggioerrore = 1010
                    End If
                End Using
            End If
            If messaggioerrore = 0 Then

                ' messaggioerrore is passed as ExportASAP2's last argument, and the function
                ' returns whatever it holds after that call.
                ExportASAP2(SharedVars, CommandLineOptions.Asap2ExportDeviceFileName, CommandLineOptions.Asap2ExportLanguage, ASAP2_ExportEven_on_Replace_DisplayIdentifier_With_ASAP3Name, ASAP2_ExportEven_on_Replace_Name_With_ASAP3Name, ASAP2_ExportEven_on_Replace_related_channel_with_label_if_missing, CommandLineOptions.ASAP2_replace_period_on_identifier, CommandLineOptions.ASAP2_replace_number_on_identifier, CommandLineOptions.ASAP2_replace_iterator_on_identifier, CommandLineOptions.ASAP2_replace_Slash_on_identifier, messaggioerrore)
            End If
        Else
            messaggioerrore = 1001
        End If
        Return messaggioerrore
    End Function

    ''' <summary>
    ''' Reads the device file at deviceIndex and counts its rows flagged Open. All three outputs
    ''' start at 0 and stay 0 if the read fails. Open variables come from Channels. Open categories
    ''' add up the open rows of cuboids, curves, limits, maps, values and shared axes.
    ''' </summary>
    Public Sub CountOpenCalibrationItems(ByVal deviceIndex As Integer, ByRef valNumberofOpenedVariables As Integer, ByRef valNumberofOpenedCategories As Integer, ByRef TotalNumbercategories As Integer)

        TotalNumbercategories = 0
        valNumberofOpenedVariables = 0
        valNumberofOpenedCategories = 0

        Dim rwDatasetvar As New DataSet
        Dim dum2 As Boolean
        Dim return_with_checksum_error As Boolean = False
        Dim return_with_Tooling_error_healed As Boolean = False
        Dim Interminate_changes_in_actual_calibration As Boolean = False
        Dim Return_with_integrity_error_restored As Boolean = False
        Dim oldmessage As String = ""
        If SharedVars.ECTDevicesXMLClassObj.MyRead_DEVICE_MACRO(SharedVars.MyRemotableDatabaseManagementInterfaceObj, SharedVars.MyRemotable32AgentInterfaceObj, SharedVars.MyAlterParameter, rwDatasetvar, SharedVars.ECTDevicesXMLClassObj.CleanMultiDeviceSuffix(SharedVars.ECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(deviceIndex)), dum2, Interminate_changes_in_actual_calibration, Return_with_integrity_error_restored, oldmessage, Not SharedVars.SlaveMode, return_with_checksum_error, return_with_Tooling_error_healed, False, True) Then


            Dim OpenedChanneld() As DataRow
            ' A table is counted only when it has an Open column, and Select("Open = true")
            ' returns its flagged rows.
            If rwDatasetvar.Tables("Channels").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("Channels").Select("Open = true")
                valNumberofOpenedVariables = valNumberofOpenedVariables + OpenedChanneld.Length
            End If
            If rwDatasetvar.Tables("CalibrationCuboids").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("CalibrationCuboids").Select("Open = true")
                valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
                ' For each open cuboid, each non-empty breakpoint name with no open
                ' CalibrationSharedAxes row of that FactoryName adds one to TotalNumbercategories.
                ' For example, an open map with BreakPoint1 AX1, whose axis is open, and
                ' BreakPoint2 AX2, whose axis is not, adds 1. Single quotes in a name are doubled
                ' so the filter expression stays valid.
                For Each Opened As DataRow In OpenedChanneld
                    Dim Identifier As String
                    Identifier = Opened.Item("BreakPoint1_FactoryName")
                    If Identifier <> "" Then
                        If rwDatasetvar.Tables("CalibrationSharedAxes").Select("FactoryName='" & Identifier.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            TotalNumbercategories = TotalNumbercategories + 1
                        End If
                    End If
                    Identifier = Opened.Item("BreakPoint2_FactoryName")
                    If Identifier <> "" Then
                        If rwDatasetvar.Tables("CalibrationSharedAxes").Select("FactoryName='" & Identifier.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            TotalNumbercategories = TotalNumbercategories + 1
                        End If
                    End If
                Next
            End If
            If rwDatasetvar.Tables("CalibrationCurves").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("CalibrationCurves").Select("Open = true")
                valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
                ' Curves are checked on BreakPoint1 only.
                For Each Opened As DataRow In OpenedChanneld
                    Dim Identifier As String
                    Identifier = Opened.Item("BreakPoint1_FactoryName")
                    If Identifier <> "" Then
                        If rwDatasetvar.Tables("CalibrationSharedAxes").Select("FactoryName='" & Identifier.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            TotalNumbercategories = TotalNumbercategories + 1
                        End If
                    End If
                Next
            End If
            If rwDatasetvar.Tables("CalibrationLimits").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("CalibrationLimits").Select("Open = true")
                valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
            End If

            If rwDatasetvar.Tables("CalibrationMaps").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("CalibrationMaps").Select("Open = true")
                valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
                ' Maps check both breakpoints, as cuboids do.
                For Each Opened As DataRow In OpenedChanneld
                    Dim Identifier As String
                    Identifier = Opened.Item("BreakPoint1_FactoryName")
                    If Identifier <> "" Then
                        If rwDatasetvar.Tables("CalibrationSharedAxes").Select("FactoryName='" & Identifier.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            TotalNumbercategories = TotalNumbercategories + 1
                        End If
                    End If
                    Identifier = Opened.Item("BreakPoint2_FactoryName")
                    If Identifier <> "" Then
                        If rwDatasetvar.Tables("CalibrationSharedAxes").Select("FactoryName='" & Identifier.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            TotalNumbercategories = TotalNumbercategories + 1
                        End If
                    End If
                Next
            End If
            If rwDatasetvar.Tables("CalibrationValues").Columns.Contains("Open") Then
                OpenedChanneld = rwDatasetvar.Tables("CalibrationValues").Select("Open = true")
                valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
            End If
            ' This table's existence is tested before its own open rows are counted.
            If rwDatasetvar.Tables.Contains("CalibrationSharedAxes") Then
                If rwDatasetvar.Tables("CalibrationSharedAxes").Columns.Contains("Open") Then
                    OpenedChanneld = rwDatasetvar.Tables("CalibrationSharedAxes").Select("Open = true")
                    valNumberofOpenedCategories = valNumberofOpenedCategories + OpenedChanneld.Length
                End If
            End If
            rwDatasetvar.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Nothing is rejected. A True result from Caratteri_proibiti, given the set of letters,
    ''' digits, space, hyphen and underscore, also rejects the name. Finally, no character may be
    ''' among Path.GetInvalidFileNameChars, and an exception during that test counts as invalid.
    ''' </summary>
    Public Function IsValidDeviceName(ByVal deviceName As String) As Boolean
        Dim ris As Boolean
        If deviceName Is Nothing Then
            ris = False
        ElseIf StringModule.Caratteri_proibiti(deviceName, "QWERTYUIOPASDFGHJKLZXCVBNMqwertyuiopasdfghjklzxcvbnm1234567890 -_") Then
            ris = False
        Else
            Try
                Dim fullPath As String = deviceName
                ' Intersect treats the string as a sequence of characters, so one invalid
                ' character is enough to make Any True.
                ris = Not fullPath.Intersect(Path.GetInvalidFileNameChars).Any
            Catch ex As Exception
                ris = False
            End Try
        End If
        Return ris
    End Function

End Module
End Namespace
