' Sends a calibration file or a firmware image from the PC to an ECU, and shows progress and
' errors to the user. OmniCalibration reads the target device XML (and an optional auxiliary one),
' finds the memory-map row for the requested calibration, and then, depending on that row's
' ToDeviceVia, either launches a pseudoprogrammer or external application, or converts the file to
' a temporary .BIN and transmits it itself. After a calibration attempt that is not cut short, it
' calls NotifySomethingAboutCalibration, which posts a WM_COPYDATA message to a named window.
' Client_SendFirmwareAndMapFromPCToECU runs a packet-by-packet firmware transfer loop with its own
' progress window, and always ends by disabling write enable.
Option Explicit On

Imports DevComponents.DotNetBar
Imports CalneZa
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class Programming
    Implements IDisposable

#Region "1. Membri privati della classe e membri con accesso mediante proprietą"

#Region "First attribute (AC)"

#End Region

#Region "Third attribute (AC)"

#End Region

#End Region

#Region "Membri privati della classe e membri con accesso mediante proprietą"
#End Region

#Region "Metodi"
#Region "Procedura di calibrazione (principale o multipla)"
    ''' <summary>
    ''' Returns 1 unless a path reports success: 0 after a successful internal transmission, or
    ''' whatever LanciaPseudoProgrammerOAltro returns on the external routes. CategoriaCalibrazione
    ''' 0 means "deduce the category from the file extension". IndiceCalibrazioneTarget0Based counts
    ''' only the editable rows of that category.
    ''' </summary>
    Public Function OmniCalibration(owner As Form, MyRemotableInterface As RemotableInterfaceLib.RemoteDeviceManagementInterface, ByVal DaLineaDiComando As Boolean, ByVal NomeCompletoFileCalibrazione As String, ByVal CategoriaCalibrazione As Integer, ByVal IndiceCalibrazioneTarget0Based As Integer, ByVal NomeCompletoFileDeviceTarget As String, ByVal NomeCompletoFileDeviceAux As String, ByVal CodiceInterfacciaCan As Integer, ByVal PROGRAMMER_ID As Integer, ByVal ForcedIP As String, ByVal SerialeECU As String, ByVal CRP_output_is_ignored As Integer, ByVal istruzioni() As Instruction, ByVal enviro() As CommonModuleAC.KeyValue, ByRef TestIdDeviceModificato As Boolean, ByRef NuovoValoreTestIddevice As Boolean) As Integer


        Dim UpLoadOkFull As Integer
        Dim Temp As Boolean
        Dim TempAux As Boolean
        Dim TempTarget As Boolean

        Dim IdentificatoreFlashware As Short
        Dim TabDevices As DataSet

        Dim TabCalibrazioni As DataSet

        Dim CalibrationHasBeenReceived As Boolean

        Dim ConvertedFileCalibrazione As String

        Dim AuxTorgViewHasBeenReceived As Boolean


        Dim InstanceGuid As String

        Dim CustomBase As Integer

        ' Starts as failure; only a completed path overwrites it, so every early GoTo returns 1.
        UpLoadOkFull = 1


        TabDevices = New DataSet
        TabCalibrazioni = New DataSet


        Dim MainDeviceName As String
        MainDeviceName = ""
        ' The auxiliary device file is optional. MainDeviceName taken from it is used only by the
        ' category 1 (main calibration) transmission.
        If NomeCompletoFileDeviceAux <> "" Then
            If _sharedData.MyReadXML_general(MyRemotableInterface, TabCalibrazioni, NomeCompletoFileDeviceAux, Temp, AuxTorgViewHasBeenReceived) Then
                DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, TempAux, False, False, TabCalibrazioni, AuxTorgViewHasBeenReceived, MainDeviceName, NomeCompletoFileDeviceAux)
            End If
        End If

        ' If the target device file cannot be read, everything below is skipped, but the
        ' notification after the block is still sent and 1 is returned.
        If _sharedData.MyReadXML_general(MyRemotableInterface, TabDevices, NomeCompletoFileDeviceTarget, Temp, CalibrationHasBeenReceived) Then
            MessageModule.SendDebugMessage(5, "Mem tab readxml")
            Dim TargetDeviceName As String
            TargetDeviceName = ""

            DeviceProperties.GetMainDevicePropertiesByDeviceFullName(_sharedData, _communication, _deviceNameList, False, TempTarget, False, False, TabDevices, CalibrationHasBeenReceived, TargetDeviceName, NomeCompletoFileDeviceTarget)

            ' The target's CpVersion is later passed to SendMapFromPCToECU as the flashware
            ' identifier.
            IdentificatoreFlashware = _communication.DevIDVAR(TargetDeviceName).CpVersion

            Dim myTabDevDef As DataTable, RowPulita As DataRow

            Dim ExtensionOfCalibrationFile As String, DataRowsOfThisExtension As DataRow(), ImportanceOrderDataRowsOfThisExtension As DataRow()
            ' The extension is upper-cased and without the dot. The X variants are folded to their
            ' base form below: "TABX" and "CDFX" become "TAB", "LRNX" becomes "LRN", "ECFX"
            ' becomes "ECF". Any other extension is kept as is.
            ExtensionOfCalibrationFile = UCase(FileModule.GetFileExtWithoutDot(NomeCompletoFileCalibrazione))

            Select Case "." & ExtensionOfCalibrationFile
                Case ".TABX", ".CDFX"
                    ExtensionOfCalibrationFile = Replace(".TAB", ".", "")
                Case ".LRNX"
                    ExtensionOfCalibrationFile = Replace(".LRN", ".", "")
                Case ".ECFX"
                    ExtensionOfCalibrationFile = Replace(".ECF", ".", "")
            End Select

            myTabDevDef = TabDevices.Tables("MemoryMap")

            ' The extension is needed only for category 0. For example, "map.lrnx" yields "LRN",
            ' and the first MemoryMap row with ID='LRN' supplies the real CalibrationType.
            Select Case CategoriaCalibrazione
                Case 0

                    Dim MyMemoryAreasRows As DataRow()
                    MyMemoryAreasRows = myTabDevDef.Select("ID='" & UCase(ExtensionOfCalibrationFile) & "'")
                    If MyMemoryAreasRows.Length > 0 Then
                        CategoriaCalibrazione = MyMemoryAreasRows(0).Item("CalibrationType")
                    End If

                    ' No matching row, or a row whose own type is 0, leaves the category at 0. The
                    ' method then exits without calibrating or notifying.
                    If CategoriaCalibrazione = 0 Then
                        GoTo UscitaSenzaCalibrare
                    End If
                Case 1, 2, 3
                ' Only categories 1, 2 and 3 go on. Any other explicit value exits returning 1.
                Case Else
                    GoTo UscitaSenzaCalibrare
            End Select

            ' Rows of the chosen category are taken in Counter order. ricavaInsiemi splits them
            ' into sets, and only the editable set is used here.
            DataRowsOfThisExtension = TabDevices.Tables("MemoryMap").Select("CalibrationType=" & Str(CategoriaCalibrazione), "Counter ASC")
            ImportanceOrderDataRowsOfThisExtension = New DataRow() {}
            Dim EditableDataRowsOfThisExtension As DataRow()
            EditableDataRowsOfThisExtension = New DataRow() {}

            Dim NothingValueModified_CHESONO_DataRowsOfThisExtension As DataRow()
            NothingValueModified_CHESONO_DataRowsOfThisExtension = New DataRow() {}
            Dim xtr3DataRowsOfThisExtension As DataRow()
            xtr3DataRowsOfThisExtension = New DataRow() {}
            _sharedData.ricavaInsiemi_download_upload_editable_exportable(DataRowsOfThisExtension, CategoriaCalibrazione, ImportanceOrderDataRowsOfThisExtension, EditableDataRowsOfThisExtension, NothingValueModified_CHESONO_DataRowsOfThisExtension, xtr3DataRowsOfThisExtension)


            ' The index must fall inside the editable set. With 3 editable rows, index 3 exits
            ' while index 2 selects the last row.
            If EditableDataRowsOfThisExtension.Length <= IndiceCalibrazioneTarget0Based Then GoTo UscitaSenzaCalibrare
            RowPulita = EditableDataRowsOfThisExtension(IndiceCalibrazioneTarget0Based)

            Dim Extension_of_Column_in_Mem_Tab_CHESONO As String

            ' When the memory map has permanent-write columns, every address, size and page-size
            ' column read below gets the "_PermanentWrite" suffix, e.g.
            ' "XA_AMMStartAddress_PermanentWrite".
            If RowPulita.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite") Then
                Extension_of_Column_in_Mem_Tab_CHESONO = "_PermanentWrite"
            Else
                Extension_of_Column_in_Mem_Tab_CHESONO = ""
            End If

            MessageModule.SendDebugMessage(5, "Mem tab beftdvs")

            ' ToDeviceVia picks the route: 2 is a pseudoprogrammer or its configured replacement,
            ' 4 is an external application, and any other value is sent by this program itself.
            Select Case CInt(RowPulita("ToDeviceVia"))

                Case 2

                    ' Without a PrgProgrammerHeader table, route 2 does nothing and the method
                    ' returns 1.
                    If TabDevices.Tables.Contains("PrgProgrammerHeader") Then ' *** Pseudoprogrammer

                        ' These External* values are class members, not locals, so they stay set
                        ' on this instance after the call.
                        ExternalApplicationIsPseudoprogrammer = True


                        If myTabDevDef.Columns.Contains("ExtApp_FileName") Then
                            If StringModule.StringaNonNull(RowPulita, "ExtApp_FileName") <> "" Then
                                ExternalApplication = TranslatedFileName(RowPulita("ExtApp_FileName"))
                                ExternalApplication_Parameters = StringModule.StringaNonNull(RowPulita, "ExtApp_Parameters")

                                ' "{d}" in the configured parameters is replaced by the full
                                ' target device file path. For example, "-dev {d}" becomes "-dev "
                                ' followed by that path.
                                ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)
                                ExternalApplicationIsPseudoprogrammer = False
                            End If
                        End If

                        Dim OkParametriServer As Boolean
                        OkParametriServer = False

                        ' The standard pseudoprogrammer needs a registry FileName (message 195
                        ' otherwise) and must not already be running (message 194). A configured
                        ' external application only has to exist on disk (message 196).
                        If ExternalApplicationIsPseudoprogrammer Then
                            ' *** Pseudoprogrammer standard
                            If GetPseudoProgrammerRegistryValue("FileName") = "" Then
                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 195, Nothing)
                            ElseIf PseudoProgrammerIsRunning() Then
                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 194, Nothing)
                            Else
                                OkParametriServer = True
                            End If
                        Else
                            If System.IO.File.Exists(ExternalApplication) Then
                                OkParametriServer = True
                            Else
                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                            End If

                        End If

                        If OkParametriServer Then
                            Dim tempFileName As String
                            tempFileName = FileModule.GetTemporaryDirectory() & "\tmp.xxx"
                            ' Collapses the doubled backslash produced when the temporary
                            ' directory already ends with one, e.g. "Temp\\tmp.xxx" becomes
                            ' "Temp\tmp.xxx".
                            StringModule.SostituisciStringa(tempFileName, "\\", "\")
                            Dim Lookup_Targhetta_OK As Boolean
                            ' The calibration is first saved into the temporary file, and that
                            ' same file is then handed to the launcher as both file arguments. If
                            ' saving fails, nothing is launched and 1 is returned.
                            If Gestione_frmTrasTable_SAVE_MAP_NK(owner, DaLineaDiComando, StringModule.StringToInt32(SerialeECU), TabDevices, CalibrationHasBeenReceived, NomeCompletoFileDeviceTarget, NomeCompletoFileCalibrazione, IndiceCalibrazioneTarget0Based, tempFileName, Lookup_Targhetta_OK, CRP_output_is_ignored) Then
                                UpLoadOkFull = LanciaPseudoProgrammerOAltro(owner, tempFileName, tempFileName, enviro, PROGRAMMER_ID, _communication.DevIDVAR(TargetDeviceName).ProtocolType, ForcedIP)
                            End If
                        End If

                    End If ' ***************************************** Fine gestione esterni
                Case 4  ' Applicazione esterna

                    ExternalApplicationIsPseudoprogrammer = False

                    If myTabDevDef.Columns.Contains("ExtApp_FileName") Then
                        If StringModule.StringaNonNull(RowPulita, "ExtApp_FileName") <> "" Then
                            ' Unlike route 2, an empty ExtApp_FileName leaves ExternalApplication
                            ' as it was, so the existence check below tests whatever value the
                            ' member already holds.
                            ExternalApplication = TranslatedFileName(RowPulita("ExtApp_FileName"))
                            ExternalApplication_Parameters = StringModule.StringaNonNull(RowPulita, "ExtApp_Parameters")

                            ExternalApplication_Parameters = Replace(ExternalApplication_Parameters, "{d}", NomeCompletoFileDeviceTarget)
                        End If
                    End If

                    Dim OkParametriServer As Boolean
                    OkParametriServer = False
                    If System.IO.File.Exists(ExternalApplication) Then
                        OkParametriServer = True
                    Else
                        Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 196, New String() {ExternalApplication})
                    End If

                    If OkParametriServer Then

                        Dim tempFileName As String
                        tempFileName = NomeCompletoFileCalibrazione
                        Dim tempFileName2 As String
                        tempFileName2 = tempFileName
                        ' ASCII or XML calibrations are converted to a temporary .BIN. The
                        ' launcher then receives the original name and the converted one. If
                        ' conversion fails, no launch happens and the result stays 1. Binary files
                        ' are passed with both names equal.
                        If ECTCalibrationMethods.CalibrationASCIIFormatOrXML(tempFileName) Then
                            ConvertedFileCalibrazione = FileModule.GetTemporaryDirectory() & "\" & FileModule.GetFileAndExt(tempFileName) & ".BIN"
                            StringModule.SostituisciStringa(ConvertedFileCalibrazione, "\\", "\")
                            If ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(tempFileName, ConvertedFileCalibrazione) Then
                                tempFileName2 = ConvertedFileCalibrazione
                                UpLoadOkFull = LanciaPseudoProgrammerOAltro(owner, tempFileName, tempFileName2, enviro, PROGRAMMER_ID, _communication.DevIDVAR(TargetDeviceName).ProtocolType, ForcedIP)
                            End If
                        Else

                            UpLoadOkFull = LanciaPseudoProgrammerOAltro(owner, tempFileName, tempFileName2, enviro, PROGRAMMER_ID, _communication.DevIDVAR(TargetDeviceName).ProtocolType, ForcedIP)


                        End If

                    End If

                Case Else 'Trasmissione ECF 


                    MessageModule.SendDebugMessage(5, "Mem tab app 0")
                    ' Every file sent on this route goes through this temporary .BIN, whether
                    ' converted or copied.
                    ConvertedFileCalibrazione = FileModule.GetTemporaryDirectory() & "\" & FileModule.GetFileAndExt(NomeCompletoFileCalibrazione) & ".BIN"
                    StringModule.SostituisciStringa(ConvertedFileCalibrazione, "\\", "\")

                    Try
                        ' A leftover file from an earlier run is removed first. Deletion errors
                        ' are ignored, and the later copy overwrites anyway.
                        If System.IO.File.Exists(ConvertedFileCalibrazione) Then System.IO.File.Delete(ConvertedFileCalibrazione)
                    Catch ex As Exception
                    End Try

                    ' CDFX files are not sent on this route. Because the jump skips the Dispose
                    ' near the end, each early exit below disposes TabDevices itself.
                    If UCase(Path.GetExtension(NomeCompletoFileCalibrazione)) = ".CDFX" Then
                        TabDevices.Dispose()
                        GoTo UscitaSenzaCalibrare
                    End If


                    ' Text or XML tables are decoded to binary. A binary service file is copied
                    ' unchanged, so the transmission code below always reads
                    ' ConvertedFileCalibrazione.
                    If ECTCalibrationMethods.CalibrationASCIIFormatOrXML(NomeCompletoFileCalibrazione) Then
                        'Continua: trasmissione del file decodificato (.BIN)
                        If Not ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(NomeCompletoFileCalibrazione, ConvertedFileCalibrazione) Then
                            _communication.MessaggioProblemaComunicazione(TargetDeviceName, MenuDataSet, ErrorCode, EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_TabToBinConversion", _languageCode, New String() {ConvertedFileCalibrazione}), False)
                            TabDevices.Dispose()
                            GoTo UscitaSenzaCalibrare
                        End If
                    Else
                        'Continua: trasmissione del file di servizio binario

                        Try
                            System.IO.File.Copy(NomeCompletoFileCalibrazione, ConvertedFileCalibrazione, True)
                        Catch
                            _communication.MessaggioProblemaComunicazione(TargetDeviceName, MenuDataSet, ErrorCode, EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_BinToBinConversion", _languageCode, New String() {ConvertedFileCalibrazione}), False)
                            TabDevices.Dispose()
                            GoTo UscitaSenzaCalibrare

                        End Try

                    End If


                    ' Category 1 goes through the main-calibration transmission. Categories 2 and
                    ' 3 are written directly to the address and size read from the selected
                    ' memory-map row.
                    Select Case CategoriaCalibrazione
                        Case 1

                            If TrasmissioneCalibrazionePrincipale(owner, ConvertedFileCalibrazione, NomeCompletoFileDeviceTarget, TabDevices, CalibrationHasBeenReceived, IndiceCalibrazioneTarget0Based, CodiceInterfacciaCan, PROGRAMMER_ID, SerialeECU, istruzioni, MainDeviceName, Extension_of_Column_in_Mem_Tab_CHESONO, TestIdDeviceModificato, NuovoValoreTestIddevice) Then
                                'Se ok
                                UpLoadOkFull = 0

                            End If

                        Case Else

                            Dim AddressOfCalibrationInECUMemory As AddressS

                            Dim CalibrationSize_in_ECU_Memory As Integer

                            AddressOfCalibrationInECUMemory = New AddressS
                            AddressOfCalibrationInECUMemory.Initialize()

                            ' Addressing follows OfflineAddressing and reads the start address
                            ' from the suffixed column chosen earlier.
                            AddressOfCalibrationInECUMemory = _communication.Get_XA_AMMStartAddress(OfflineAddressing, TargetDeviceName, RowPulita, "XA_AMMStartAddress" & Extension_of_Column_in_Mem_Tab_CHESONO)

                            If AddressOfCalibrationInECUMemory.IsOK = False Then
                                _communication.MessaggioProblemaComunicazione(TargetDeviceName, MenuDataSet, ErrorCode, EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_SelectedCalibration_Address", _languageCode, Nothing), False)
                                TabDevices.Dispose()
                                GoTo UscitaSenzaCalibrare
                            End If

                            If Not (_communication.GetLunghezzaTabella(OfflineAddressing, RowPulita, TargetDeviceName, "", "", "XAV_SizeValue" & Extension_of_Column_in_Mem_Tab_CHESONO, CalibrationSize_in_ECU_Memory)) Then
                                _communication.MessaggioProblemaComunicazione(TargetDeviceName, MenuDataSet, ErrorCode, EvneZa.VoceDiDatabaseMenu(MenuDataSet, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", _languageCode, Nothing), False)
                                TabDevices.Dispose()
                                GoTo UscitaSenzaCalibrare
                            End If

                            ' A size of zero or less is reported with message 89, which shows the
                            ' size, and the method stops.
                            If CalibrationSize_in_ECU_Memory <= 0 Then

                                Filtered_Gestione_MsgBox(owner, MessageDataSet, MenuDataSet, _languageCode, MsgBoxStyle.OkOnly, 89, New String() {Str(CalibrationSize_in_ECU_Memory)})
                                TabDevices.Dispose()
                                GoTo UscitaSenzaCalibrare
                            End If


                            ' The translation RAM address is only initialised here and is passed
                            ' unchanged to SendMapFromPCToECU.
                            Dim Ram_Address_begin_of_translation_CHESONO As New AddressS

                            Ram_Address_begin_of_translation_CHESONO = New AddressS
                            Ram_Address_begin_of_translation_CHESONO.Initialize()

                            Dim MemoryChangedToBeUpdated_true_else_false As Boolean

                            Dim Checksum_ByteUpdateDelay As Integer

                            Checksum_ByteUpdateDelay = 4  ' Valore non importante

                            Dim PageSizeInByte As Integer


                            ' Starts as True before PageSizeFromOpenedDatabase is called. Its
                            ' value after that call is what SendMapFromPCToECU receives.
                            MemoryChangedToBeUpdated_true_else_false = True

                            PageSizeInByte = _communication.PageSizeFromOpenedDatabase(RowPulita, Extension_of_Column_in_Mem_Tab_CHESONO, MemoryChangedToBeUpdated_true_else_false)

                            Dim ByteUpdateDelayInmSec As Double

                            ByteUpdateDelayInmSec = _communication.ByteUpdateDelayFromOpenedDatabase(RowPulita, Extension_of_Column_in_Mem_Tab_CHESONO)

                            MessageModule.SendDebugMessage(5, "Mem tab app ecf/lrn 0")

                            If SendMapFromPCToECU(owner, ConvertedFileCalibrazione, TargetDeviceName, AddressOfCalibrationInECUMemory, CalibrationSize_in_ECU_Memory, Ram_Address_begin_of_translation_CHESONO, PageSizeInByte, ByteUpdateDelayInmSec, CBool(MemoryChangedToBeUpdated_true_else_false), IdentificatoreFlashware, PROGRAMMER_ID) Then
                                MessageModule.SendDebugMessage(5, "Mem tab app ecf/lrn 1")

                                ' After a successful write, category 3 also resets the ECU and
                                ' category 2 does not. The result becomes 0 in both cases,
                                ' whatever the reset does.
                                Select Case CategoriaCalibrazione

                                    Case 3
                                        MessageModule.SendDebugMessage(5, "Mem tab app ecf reset  0")
                                        reset_ECU_euro12_type(owner, DaLineaDiComando, NomeCompletoFileDeviceTarget, TabDevices, CalibrationHasBeenReceived)
                                        MessageModule.SendDebugMessage(5, "Mem tab app ecf reset  1")

                                End Select

                                UpLoadOkFull = 0
                            End If

                    End Select

                    ' The temporary .BIN is removed whether or not the transmission succeeded.
                    ' Errors during removal are ignored.
                    Try
                        If System.IO.File.Exists(ConvertedFileCalibrazione) Then System.IO.File.Delete(ConvertedFileCalibrazione)
                    Catch ex As Exception
                    End Try
            End Select


            TabDevices.Dispose()
        End If

        ' Reached after any route that did not jump out, including failed transfers and an
        ' unreadable device file. A fresh GUID and base 1200 are used, and the index is made
        ' 1-based, so index 0 is reported as 1.
        InstanceGuid = Guid.NewGuid.ToString

        CustomBase = 1200

        NotifySomethingAboutCalibration(NomeCompletoFileDeviceTarget, CategoriaCalibrazione, IndiceCalibrazioneTarget0Based + 1, InstanceGuid, CustomBase)
UscitaSenzaCalibrare:
        ' The jump target skips the notification, so early exits are never reported to the
        ' listening window.
        Return UpLoadOkFull

    End Function

    ''' <summary>
    ''' The descriptor carries only the device file name without extension, the category, the
    ''' 1-based index and the GUID. Address, size and delay are zero, page size is 1 and the client
    ''' ID is 5.
    ''' </summary>
    Public Sub NotifySomethingAboutCalibration(NomeCompletoFileDeviceTarget As String, CategoriaCalibrazione As Integer, IndiceCalibrazioneTarget1Based As Integer, myguid As String, CustomBase As Integer)
        Dim StruttCommand As EvneZa.PassaggioDatiEditazioneCalibrazione
        StruttCommand = New EvneZa.PassaggioDatiEditazioneCalibrazione
        StruttCommand.FullDeviceName = Path.GetFileNameWithoutExtension(NomeCompletoFileDeviceTarget)
        StruttCommand.CalibrationType = CategoriaCalibrazione
        StruttCommand.Descriptor = ""

        StruttCommand.CalibrationIndex1based = IndiceCalibrazioneTarget1Based
        StruttCommand.CalibrationStartAddress = 0
        StruttCommand.CalibrationSize = 0
        StruttCommand.DD_ByteUpdateDelay = 0
        StruttCommand.DD_PageSize = 1
        StruttCommand.ChangedMemoryAreaStartAddress = 0
        StruttCommand.ChangedMemoryAreaSize = 0


        StruttCommand.ECTModifierClientID = 5

        StruttCommand.ECTObjectGUID = myguid
        StruttCommand.StartTick = 0
        StruttCommand.Index = 0


        Try
            Dim BufferRisposta As Byte()
            Dim SizingOfMessage As Integer

            Dim fDefectiveApplicationHandle As IntPtr
            ' If no window with this name exists, the handle is zero and nothing is sent. Any
            ' exception in the block is swallowed, so the notification never affects the caller.
            fDefectiveApplicationHandle = FindProcessByWindowName(Nothing, "ELVENO_ECTDN_MAINMENU_MSG_MANAGER", True)
            If fDefectiveApplicationHandle.ToInt32 <> 0 Then

                SizingOfMessage = StruttCommand.StructureSize
                ReDim BufferRisposta(SizingOfMessage)

                Dim leggi() As Byte

                leggi = StruttCommand.ToByteArray

                Dim plRetVal As IntPtr
                ' The structure bytes are copied into unmanaged memory because COPYDATASTRUCT
                ' carries a pointer. The memory is freed once SuperSendMessageCopy returns.
                plRetVal = Marshal.AllocCoTaskMem(StruttCommand.StructureSize)
                Marshal.Copy(leggi, 0, plRetVal, StruttCommand.StructureSize)
                Dim Myout As COPYDATASTRUCT
                Myout = New COPYDATASTRUCT
                Myout.cbData = StruttCommand.StructureSize
                Myout.dwData = Nothing
                Myout.lpData = plRetVal
                ' 74 is the Windows WM_COPYDATA message. The third argument is CustomBase + 5,
                ' which is 1205 when called from OmniCalibration.
                SuperSendMessageCopy(fDefectiveApplicationHandle, 74, CustomBase + 5, Myout)
                Marshal.FreeCoTaskMem(plRetVal)

            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Send a firmware and its own calibrations to an ECU
    ''' </summary>
    ''' <returns>True if the transfer completed without errors</returns>
    Public Function Client_SendFirmwareAndMapFromPCToECU(owner As Form, ByVal Buffone() As Byte,
                         ByVal NomeOggettoLocale As String,
                         ByVal Title1 As String, ByVal Title2 As String,
                         ByVal ResetEsplicito As Boolean, ByVal ResetVar As SyneBex.ResetType, ByVal TempodiSpegnimentoIpotizzatoInSec As Double, ByVal TimeLeft As SyneBex.TimeLeftType,
                         ByVal Lunghezza_massima_bin As Integer, ByVal Indirizzo_assoluto As UInt64,
                         ByVal Indirizzo_interno_a_file As Long, ByVal CarattereFirmware As String,
                         ByVal devicename As String, ByVal Invia_inizio_e_lunghezza As Integer, ByVal Invia_lunghezza_word_dopo_ACK As Integer, ByVal Invia_lunghezza_e_lunghezza_Dword_dopo_ACK As Integer,
                         ByRef TestIdDevice As Boolean,
                         ByVal GeneralCpVersion As Integer, ByVal PacketPacketuSecInterval As Integer, ByVal PausaMillesimiDopoAcknowledgeCancellazioneFlash As Double, ByVal NomeFirmware As String, ByVal Nometabella As String, ByVal CodiceInterfacciaCan As Integer, ByVal CodiceDelSofwareProgrammatore As Integer, ByVal SerialeECU As String,
                        ByRef StatoCorrente_Code() As Integer, ByRef StatoCorrente_Text() As String, ByVal AllowRetry As Boolean,
                        ByVal MSG_Array() As String, ByVal CheckSum_TimeOutLimit_mSec As Integer, ByVal LetturaInizioTSProibita As Boolean, ByVal istruzioni() As Instruction, ByVal DeviceNameAux As String, Optional ByRef DurataLoopAckInmSec As Double = 0) As Boolean

        ' Returns True only when no error entry was added to StatoCorrente_Code. The progress
        ' window is created at the start and closed at the end, and the write-disable cleanup runs
        ' on every exit path.
        Dim Indirizzo_programmazione_iniziale As Integer


        Dim Indirizzo_programmazione_todopacket As Integer

        Dim I As Integer

        Dim NumeroMacroLoops As Integer
        Dim ROM_Address As UInt64
        Dim Lunghezza_dati As UInt64
        Dim RAM_Address As UInt64

        Dim PageSize As UInt64

        Dim Lunghezza_programmazione_todopacket As Integer

        Dim ErrorCode_Array(ERRORE_Errore_in_ricezione_ENQ - 1) As Integer

        Dim NumeroDiVoci As Integer

        Dim NumeroDiVociErrore As Integer

        Dim Buffer_Indirizzo(7) As Byte

        Dim ErrorString As String

        ' A timeout of zero means the 5000 ms default.
        If CheckSum_TimeOutLimit_mSec = 0 Then CheckSum_TimeOutLimit_mSec = 5000 '' 2015-11-16

        Dim ResetCrit As Integer
        ResetCrit = 1


        ' An upper bound of 0 means "no error so far". Errors are appended from index 1 on, and
        ' the checks below test UBound against 0.
        ReDim StatoCorrente_Code(0) 'Trasmissione deve ancora essere avvenuta ma non sono ancora emersi problemi

        ReDim StatoCorrente_Text(0)


        Dim NuovoAcknowledgeGiaRicevuto As Boolean

        Client_SendFirmwareAndMapFromPCToECU = False


        ' ProgressForm is a class member. It is created per call and released to Nothing at the
        ' end, so it exists only while this method runs.
        ProgressForm = New ProgressWindow

        InizializzaProgrammazione()

        MostraProgresso(Title1, Title2)

        ProgressForm.TProgressBar.Value = 0
        ProgressForm.TProgressBar.Visible = True

        ' Derives the ROM and RAM addresses, data length, page size and initial programming
        ' address from the buffer. If that fails, an out-of-bounds write error is recorded and the
        ' method goes straight to cleanup.
        If RicavaInidirizziELunghezzaDaBuffone(Buffone, Invia_inizio_e_lunghezza, Indirizzo_assoluto, Indirizzo_interno_a_file, Indirizzo_programmazione_iniziale, Lunghezza_massima_bin, ROM_Address, Lunghezza_dati, RAM_Address, PageSize) = False Then
            AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Indirizzo_di_scrittura_fuori_limiti, "")
            GoTo UscitaConIndiceInvioNonValido
        End If


        'PROGRAMMAZIONE

        Do

            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(0) & """" & NomeOggettoLocale & """")
            Logga("Inizio loops", True)

            ' Each pass first runs the macro loops, which must return exactly 1. Any error they
            ' record also aborts the pass.
            If MacroLoopsAuto(owner, CodiceDelSofwareProgrammatore, devicename,
                              TestIdDevice, StatoCorrente_Code, StatoCorrente_Text,
                              CarattereFirmware, Invia_inizio_e_lunghezza, ROM_Address, Indirizzo_programmazione_iniziale, GeneralCpVersion, ResetCrit, ResetEsplicito, ResetVar, TimeLeft, NomeOggettoLocale, TempodiSpegnimentoIpotizzatoInSec, MSG_Array, LetturaInizioTSProibita, DurataLoopAckInmSec, istruzioni, DeviceNameAux) <> 1 Then
                Logga("Errore nei loops", True)
                GoTo UscitaConIndiceInvioNonValido
            End If


            If UBound(StatoCorrente_Code) > 0 Then
                Logga("Errore nei loops (trovati errori)", True)
                GoTo UscitaConIndiceInvioNonValido
            End If

            Gestione_frmStato_Programmazione("APPEND", MSG_Array(4))

            ' These flags are Integers, so any nonzero value enables the extra packet.
            If Invia_lunghezza_word_dopo_ACK Then

                If PausaMillesimiDopoAcknowledgeCancellazioneFlash > 0 Then

                    TimeModule.DoubleMsPause(PausaMillesimiDopoAcknowledgeCancellazioneFlash)

                End If

                NumeroDiVoci = 2

                'Invia byte lunghezza programmazione
                Buffer_Indirizzo(0) = CType(((Indirizzo_programmazione_iniziale \ 256) And &HFF), Byte)
                Buffer_Indirizzo(1) = CType((Indirizzo_programmazione_iniziale And &HFF), Byte)

                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 2, NumeroDiVoci, Buffer_Indirizzo)
                PrintBitRateLabel(devicename, DefaultBitRate)

            End If


            If Invia_lunghezza_e_lunghezza_Dword_dopo_ACK Then

                NumeroDiVoci = 6


                'Invia indirizzo (high + mid + low) e byte lunghezza programmazione
                Buffer_Indirizzo(0) = CType(((Indirizzo_assoluto \ 65536) And &HFF), Byte)
                Buffer_Indirizzo(1) = CType(((Indirizzo_assoluto \ 256) And &HFF), Byte)

                Buffer_Indirizzo(2) = CType((Indirizzo_assoluto And &HFF), Byte)

                Buffer_Indirizzo(3) = CType(((Indirizzo_programmazione_iniziale \ 65536) And &HFF), Byte)
                Buffer_Indirizzo(4) = CType(((Indirizzo_programmazione_iniziale \ 256) And &HFF), Byte)
                Buffer_Indirizzo(5) = CType((Indirizzo_programmazione_iniziale And &HFF), Byte)


                'Trasmetti ECU_indirizzo_max_programmazione
                _communication.SCO_GenericaScritturaPacchettoCan_ker(devicename, 6, NumeroDiVoci, Buffer_Indirizzo)
                PrintBitRateLabel(devicename, DefaultBitRate)

            End If

            PrintBitRateLabel(devicename, DefaultBitRate)

            ' SpedizioneDati sends the data and updates the current packet's address and length,
            ' which are tested next.
            If Not SpedizioneDati(Buffone, ROM_Address, Indirizzo_programmazione_iniziale, devicename,
                                  PacketPacketuSecInterval, Indirizzo_programmazione_todopacket,
                                  Lunghezza_programmazione_todopacket,
                                  StatoCorrente_Code, StatoCorrente_Text, RAM_Address, PageSize,
                                  NomeFirmware, Nometabella, CodiceInterfacciaCan, CodiceDelSofwareProgrammatore, SerialeECU) Then
                GoTo UscitaConIndiceInvioNonValido
            End If

            ' The loop ends normally once the current packet address falls below the initial
            ' programming address.
            If Indirizzo_programmazione_todopacket < Indirizzo_programmazione_iniziale Then Exit Do


            ' The length is reduced to 16 bits before the checksum wait. For example, 0x12345
            ' becomes 0x2345.
            Lunghezza_programmazione_todopacket = Lunghezza_programmazione_todopacket Mod &H10000

            Gestione_frmStato_Programmazione("SINGLE", Indirizzo_programmazione_todopacket.ToString & " / " & Indirizzo_programmazione_iniziale.ToString)
            LoopDiAttesaCheckSumDopoSendFirmware(Lunghezza_programmazione_todopacket, devicename, StatoCorrente_Code, StatoCorrente_Text, CheckSum_TimeOutLimit_mSec, AllowRetry, NuovoAcknowledgeGiaRicevuto)

            ' Another pass runs only when a new acknowledge was received during the checksum wait.
            ' Otherwise the transfer stops and goes to cleanup.
            If Not NuovoAcknowledgeGiaRicevuto Then GoTo UscitaConIndiceInvioNonValido

        Loop

        If NumeroDiVociErrore > 0 Then

            NumeroMacroLoops = ErrorCode_Array(1)

            Select Case NumeroMacroLoops

                Case ERRORE_Errore_di_Checksum
                    If NumeroDiVociErrore = 2 Then
                        ErrorString = ": " & Trim(Str(ErrorCode_Array(2)))
                    Else
                        ErrorString = ""
                    End If


                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Ricevuto_NACK, ErrorString)


                Case Else
                    ErrorString = ":"

                    For I = 2 To NumeroDiVociErrore
                        ErrorString = ErrorString & " " & Trim(Str(ErrorCode_Array(I)))
                    Next I

                    AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, ErrorString)

            End Select

        Else

            AssegnaErrore_Auto(StatoCorrente_Code, StatoCorrente_Text, ERRORE_Errore_Imprevisto, "")

        End If

' Cleanup common to every exit: it restores the bit-rate label, resets the flash write time to 0
' and disables write enable before reporting.
UscitaConIndiceInvioNonValido:


        PrintBitRateLabel(devicename, BitRateCode)

        _communication.SCO_Tempo_Scrittura_Flash_uSec(0)
        Logga("Dis. wren", True)
        Gestione_frmStato_Programmazione("APPEND", MSG_Array(Messaggio_DisabilitazioneWren_Index))


        _communication.SCO_DisWren()


        PrintBitRateLabel(devicename, BitRateCode)


        ' With no error entries, the success message is shown and True is returned. Otherwise the
        ' first error is shown with its text.
        If UBound(StatoCorrente_Code) = 0 Then
            'Solo il messaggio standard

            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(Messaggio_TrasmissioneOk_Index)) 'Trasmissione file completata con successo
            Client_SendFirmwareAndMapFromPCToECU = True
        Else

            Gestione_frmStato_Programmazione("SINGLE", MSG_Array(StatoCorrente_Code(1)) & Trim(StatoCorrente_Text(1)))

        End If


        ' Any further errors are appended in recorded order. With a single error this loop does
        ' not run.
        For I = 2 To UBound(StatoCorrente_Code)

            Gestione_frmStato_Programmazione("APPEND", MSG_Array(StatoCorrente_Code(I)) & Trim(StatoCorrente_Text(I)))

        Next I


        ' Errors show a warning box holding the accumulated status text. On success there is a
        ' one-second pause instead, so the message can be read.
        If UBound(StatoCorrente_Code) > 0 Then

            Filtered_Gestione_MsgBox(owner, ProgressForm.TestoStato.Text, MsgBoxStyle.Exclamation, "Warning!")

        Else

            TimeModule.msPause(1000)

        End If

        PrintBitRateLabel(devicename, BitRateCode)


        Logga("Fine procedura.", True)

        ' The progress window is hidden, closed and released, so the next call starts with a new
        ' one.
        ProgressForm.TProgressBar.Visible = False

        ProgressForm.Close()

        ProgressForm = Nothing

    End Function

#End Region


#End Region

End Class
