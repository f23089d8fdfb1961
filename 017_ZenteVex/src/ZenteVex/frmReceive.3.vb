' Reads one calibration table from the selected device into memory, then either checks its MD5
' digest against a reference file or saves it to a file chosen by the user. The single method
' loads the device's memory-map DataSet and picks the download row for the checked table. It
' resolves the table's start address and length, and on readable calibrations it opens the map on
' the device before reading. After the read, the saved file can get header, learn, boost and
' checksum corrections, with the buffer saved again when the checksum is patched. The field
' _pathText is set here and read back as the suggested extension, and the DataSet is disposed on
' every exit path after it is created.
Imports System.Text
Imports PriteVia
Imports DeviceAccess
Imports DeviceGridUtilities

Namespace ZenteVex
Partial Public Class frmReceive
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' With OnlyGetMD5 set, the version check is skipped and the read buffer is only hashed and
    ''' compared with a user-chosen .MD5 file. Nothing is saved in that mode. Otherwise the buffer
    ''' is saved and then post-processed. Every failure shows a message, disposes MyadoDeviceDs and
    ''' returns early, so no partial save happens before the read succeeds.
    ''' </summary>
    Public Sub Gestione_frmReceive_ricevi_tabella(Optional ByVal OnlyGetMD5 As Boolean = False)


        Dim EnableCommunicationError As Boolean
        Dim EnableTelaiErrore As Boolean
        Dim LunghezzaTabella As Integer
        Dim MyAddressBlockStart As New CalneZa.AddressS
        Dim MyrelativeOffset As Long
        Dim MyAddressBlockStartIniziale As New CalneZa.AddressS
        Dim MyAddressFirstCalibration As New CalneZa.AddressS
        Dim MyaddressEnd As New CalneZa.AddressS
        Dim NomeFileCalibrazione As String = ""
        Dim ComSelezionata As String = ""
        Dim MyMapType As UInt64
        Dim intRisposta As MsgBoxResult
        Dim MyIniName As String = ""
        Dim IndiceAddressMapKnock As Integer
        ' These arrays are only filled when the learn branch runs; they stay empty otherwise, and
        ' the offset text below is built only when TinjMapValues has more than one element.
        Dim TinjMapValues() As Integer = {}  'min value is 1
        Dim KnockNLMapValues() As Integer = {}  'min value is 1
        Dim OffsetsMiscelati As String = ""
        Dim numberOfBrkT As Integer
        Dim NomeCampo As String = ""
        Dim MyaddressTinj3D As UInt64
        Dim MyaddressOffsetMap As UInt64
        Dim ReadDataLength As Integer
        ' TipoRecordS has no initializer, so it stays 0 unless an S-record extension is chosen.
        ' Each SalvaBuffer call then receives TipoRecordS + 2, which is 2 in that case.
        Dim TipoRecordS As Integer
        Dim AggiornaIntestazione As Boolean
        Dim LearnStartAddress As UInt64
        Dim OffLineOffset As UInt64
        Dim CalculatedChecksum As Integer

        Dim ReadableCalibration As Boolean
        Dim CodiceDecimale As String = ""
        Dim BufferRicevuto() As Byte = {}

        Dim lngIndiceSelezionato As Integer


        ' The method needs at least one device row and a selection; without either it returns
        ' before any DataSet is created, so nothing needs disposing.
        If ListaDevice.Rows.Count = 0 Then Exit Sub

        If ListaDevice.SelectedRows.Count = 0 Then Exit Sub

        lngIndiceSelezionato = ListaDevice.SelectedRows(0).Index

        ' The grid row stores an index into the shared Devices table. Devices with children are
        ' skipped, so only leaf devices can be read.
        Dim IndexInListDevice As Integer = CInt(ListaDevice.Rows(lngIndiceSelezionato).Cells("DeviceIndexColumn").Value)
        If CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(IndexInListDevice).Item("ChildrenCount")) > 0 Then Exit Sub

        Dim MyIndiceTabella As Integer = 1
        ' CheckedIndices is zero-based, so the first checked table becomes a 1-based index,
        ' defaulting to 1. Every later use subtracts 1 to index the download rows, so
        ' MyIndiceTabella - 1 must be a valid index into ThrowAwayRowsArrayDeviceNew_D.
        If Me.ListaSourcetab.CheckedIndices.Count > 0 Then MyIndiceTabella = Me.ListaSourcetab.CheckedIndices(0) + 1

        'cerco se ce' selezionato un descrittore 
        Dim MyIndexDescrittore As Integer = -1
        ' The value -1 means no descriptor is checked. It turns off the descriptor verification,
        ' the header update, learn corrections and the descriptor name passed to SalvaBuffer.
        If Me.DescriptorsList.Items.Count > 0 Then
            If Me.DescriptorsList.CheckedIndices.Count > 0 Then
                MyIndexDescrittore = Me.DescriptorsList.CheckedIndices(0)
            End If
        End If

        Dim MyRomFilePath As String
        'recupero path+filename della COM per file multiple COM
        MyRomFilePath = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(ListaDevice, lngIndiceSelezionato)

        'Gestione Database
        Dim MyadoDeviceDs As New DataSet

        ' The device description is loaded into MyadoDeviceDs. If this call returns False, the
        ' whole body is skipped and only the final Dispose runs.
        If StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, MyadoDeviceDs, MyRomFilePath, EnableCommunicationError, 0, False, False, 0, 0, True, EnableTelaiErrore, False, False) Then

            DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(MyadoDeviceDs, EnableTelaiErrore, MyRomFilePath, ComSelezionata)

            ' CodiceDecimale is used twice: its non-emptiness is passed as a flag to the
            ' readable-calibration query, and the value itself goes to ApriMappa.
            CodiceDecimale = StartupModule.ServerNodes(0).ECTCommObj.ContenutoCampoGetPassSt(MyadoDeviceDs)

            'mantis 1718
            Dim CpVersion As Short = StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ComSelezionata).CpVersion 'CpVersion

            Dim MyString As String
            MyString = StartupModule.ServerNodes(0).ECTCommObj.ContenutoCampoCsiFromOpenedDatabase(MyadoDeviceDs)
            Dim MyDtMemoryMap As DataTable = MyadoDeviceDs.Tables("MemoryMap")
            ' The filter keeps only MemoryMap rows whose CalibrationType equals the current
            ' LastByteValue, sorted by Counter. The download, upload, editable and exportable
            ' subsets are then derived from these rows.
            Dim MycalibrRowArray() As DataRow = MyadoDeviceDs.Tables("MemoryMap").Select("CalibrationType=" & Str(DeviceGridHelper.LastByteValue), "Counter ASC")
            Dim ThrowAwayRowsArrayDeviceNew_D As DataRow() = {}
            Dim ThrowAwayRowsArrayDeviceNew_U As DataRow() = {}
            Dim ThrowAwayRowsArrayDeviceNew_E As DataRow() = {}
            Dim ThrowAwayRowsArrayDeviceNew_X As DataRow() = {}

            StartupModule.SharedData.RicavaInsiemi_download_upload_editable_exportable(MycalibrRowArray, DeviceGridHelper.LastByteValue, ThrowAwayRowsArrayDeviceNew_D, ThrowAwayRowsArrayDeviceNew_U, ThrowAwayRowsArrayDeviceNew_E, ThrowAwayRowsArrayDeviceNew_X)
            ' Only the download subset is used in this method. An empty download set means there
            ' is nothing to receive.
            If ThrowAwayRowsArrayDeviceNew_D.Length = 0 Then
                'selezionato nessun blocco in download
                MyadoDeviceDs.Dispose()
                Exit Sub
            End If

            'mantis 2857
            _pathText = DeviceGridHelper.GetFileExtensionByType(MyadoDeviceDs, DeviceGridHelper.LastByteValue)

            ' The static table start address must be readable before any per-table address. A
            ' failure aborts with a generic communication message.
            If StartupModule.ServerNodes(0).ECTCommObj.SCO_get_indirizzo_inizio_tab_statica(JalriRia.MainFormController._isDeviceMode, ComSelezionata, False, True).IsOK = False Then
                'errore nella selezionata della tabella standard
                StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, "", False)
                MyadoDeviceDs.Dispose()
                Exit Sub

            End If

            ' The initial block start comes from the first calibration row, not from the selected
            ' table. It is only used to compute the relative offset for readable calibrations.
            If MyDtMemoryMap.Columns.Contains("XA_AMMStartAddress") = True Then
                MyAddressBlockStartIniziale = StartupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(JalriRia.MainFormController._isDeviceMode, ComSelezionata, MycalibrRowArray(0), "XA_AMMStartAddress")
                If MyAddressBlockStartIniziale.IsOK = False Then
                    'errore nella selezionata della tabella standard
                    StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", StartupModule.LanguageCode, Nothing), False)
                    MyadoDeviceDs.Dispose()
                    Exit Sub
                End If
            End If

            ' Besides returning whether the calibration is readable, this call fills
            ' MyAddressFirstCalibration. That address is validated only when the result is True.
            ReadableCalibration = StartupModule.ServerNodes(0).ECTCommObj.GetParolaFlagDaIndirizzoAssolutoInizioTab1(MycalibrRowArray(0), ComSelezionata, CalneZa.EvneZa.ContenutoCampoStpp(MyString), CodiceDecimale <> "", MyAddressFirstCalibration)


            Dim blnBinaryFormatEnable As Boolean = False
            If MyDtMemoryMap.Columns.Contains("Binary_Format") = True Then
                ' The binary-format flag comes from the selected download row and is passed to
                ' every SalvaBuffer and correction call, so the saved file format follows that
                ' row.
                blnBinaryFormatEnable = CBool(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("Binary_Format"))
            Else
                blnBinaryFormatEnable = False
            End If

            If MyDtMemoryMap.Columns.Contains("XA_AMMStartAddress") = True Then
                ' MyAddressBlockStart is the address the table is actually read from, and it is
                ' the base for the software-name read, the save and the learn and boost
                ' corrections. When the column is missing it stays a freshly created address.
                MyAddressBlockStart = StartupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(JalriRia.MainFormController._isDeviceMode, ComSelezionata, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), "XA_AMMStartAddress")
                If MyAddressBlockStart.IsOK = False Then
                    'errore nella selezionata della tabella standard
                    StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, "", False)
                    MyadoDeviceDs.Dispose()
                    Exit Sub
                End If
            End If

            ' The table length is derived from the row's start, stop and size fields.
            ' LunghezzaTabella then drives the read length and the allocation test below.
            If StartupModule.ServerNodes(0).ECTCommObj.GetLunghezzaTabella(JalriRia.MainFormController._isDeviceMode, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), ComSelezionata, "XA_AMMStartAddress", "XA_AMMStopAddress", "XAV_SizeValue", LunghezzaTabella) = False Then
                'errore ricavo lunghezza
                StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_CalibrationSize", StartupModule.LanguageCode, Nothing), False)
                MyadoDeviceDs.Dispose()
                Exit Sub
            End If
            Dim MyArrayTableForReceive() As Byte
            Try
                ' ReDim with upper bound LunghezzaTabella gives LunghezzaTabella + 1 elements. An
                ' out-of-range length throws here, and the catch reports the length in message 89
                ' and aborts before any device read.
                ReDim MyArrayTableForReceive(LunghezzaTabella)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 89, {Trim(Str(LunghezzaTabella))})
                MyadoDeviceDs.Dispose()
                Exit Sub
            End Try


            Dim MaxDownloadBuffer As Integer = 0
            If MyDtMemoryMap.Columns.Contains("MaxDownloadBuffer") = True Then
                ' A missing column leaves 0, and a non-positive value is clamped to 0. The result
                ' is passed to ReadCalibrationRam as its buffer limit.
                MaxDownloadBuffer = CInt(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("MaxDownloadBuffer"))
                If MaxDownloadBuffer <= 0 Then MaxDownloadBuffer = 0
            End If


            If ReadableCalibration = True Then
                'errore ricavo hiLwAddress parola di ascii dell'inizio della calibrazione
                If MyAddressFirstCalibration.IsOK = False Then
                    StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_FirstCalibration_Address", StartupModule.LanguageCode, Nothing), False)
                    MyadoDeviceDs.Dispose()
                    Exit Sub
                End If
                ' The relative offset is the initial block start minus the first-calibration
                ' address, and MyaddressEnd is the block start moved back by that offset. For
                ' example, 40000 - 10000 gives 30000, and a block start of 45000 gives 15000. When
                ' the block start is below the offset, the address is reset instead of going
                ' negative.
                MyrelativeOffset = CLng(MyAddressBlockStartIniziale.ReadOnlyAddressValue) - CLng(MyAddressFirstCalibration.ReadOnlyAddressValue)
                If MyAddressBlockStart.ReadOnlyAddressValue >= MyrelativeOffset Then
                    MyaddressEnd.SetAddress(MyAddressBlockStart.ReadOnlyAddressValue - MyrelativeOffset)
                Else
                    MyaddressEnd.Initialize()
                End If
            End If

            ' IndiceEffettivo starts as the 1-based table index and is handed to
            ' ValidateDeviceVersion and then to ApriMappa, which uses it as the map to open.
            Dim IndiceEffettivo As Integer = MyIndiceTabella
            Dim ReadableCalibrationDownload As Boolean = False

            If ReadableCalibration = True Then

                ' MD5-only mode forces the download flag, so the version check below is skipped.
                If OnlyGetMD5 Then ReadableCalibrationDownload = True

                'only if we are not searching for a special table MD5
                If ReadableCalibrationDownload = False AndAlso
                        DeviceHelpers.ValidateDeviceVersion(ComSelezionata, MyaddressEnd.ReadOnlyAddressValue, IndiceEffettivo) Then
                    ReadableCalibrationDownload = True
                End If

                If ReadableCalibrationDownload Then
                    ' The map has to be opened on the device before the RAM read. A failure here
                    ' aborts with the readable-calibration error text.
                    If StartupModule.ServerNodes(0).ECTCommObj.ApriMappa(ComSelezionata, CodiceDecimale, IndiceEffettivo, JalriRia.MainFormController._isDeviceMode) = False Then
                        'errore nel cambio di mappa cma22
                        StartupModule.ServerNodes(0).ECTCommObj.MessaggioProblemaComunicazione(ComSelezionata, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.DefaultLanguageId, CalneZa.EvneZa.VoceDiDatabaseMenu(MessageTexts.DialogTexts.CommonMenuFile, "CommunicationErrorMessages", "DETAILED_ERROR_ReadableCalibration", StartupModule.LanguageCode, Nothing), False)
                        MyadoDeviceDs.Dispose()
                        Exit Sub
                    End If
                End If
            End If
            ' The read happens when the calibration is not readable, or when it is readable and
            ' the download was allowed. A readable calibration that fails the version check skips
            ' the read and falls through to Dispose.
            If ReadableCalibration = False Or ReadableCalibrationDownload = True Then
                Dim Buffer As Byte() = {}

                ' ReadCalibrationRam fills Buffer from the block start for LunghezzaTabella bytes,
                ' using MaxDownloadBuffer and CpVersion, and reports progress on Me.Progresso.
                ' Everything after this point works on Buffer.
                If CalibrationTransfer.CalibrationReader.ReadCalibrationRam(ComSelezionata, MyAddressBlockStart.ReadOnlyAddressValue, LunghezzaTabella, MaxDownloadBuffer, CpVersion, Me.Progresso, Buffer, OnlyGetMD5) = True Then
                    ' Compute Hash
                    Dim md5Object As New System.Security.Cryptography.MD5CryptoServiceProvider()
                    ' The digest is taken from the buffer as it was read, before any header, learn
                    ' or checksum change. So the .MD5 written at the end describes the received
                    ' data, not the corrected file.
                    Dim hash As Byte() = md5Object.ComputeHash(Buffer)

                    ' Output as HEX
                    Dim hexStr As New StringBuilder()
                    Dim i As Integer
                    For i = 0 To hash.Length - 1
                        hexStr.Append(hash(i).ToString("X2"))
                    Next

                    ' The 16 digest bytes become 32 uppercase hex characters through X2 and are
                    ' then lowercased. The reference file text is compared exactly, case and
                    ' whitespace included.
                    Dim hexMD5 As String = hexStr.ToString().ToLower()
                    If OnlyGetMD5 Then
                        ' The dialog needs a one-element array and returns the chosen path in
                        ' FilesMD5(0). The last-used directory is loaded before the dialog and
                        ' saved after it, so the next comparison opens in the same folder.
                        Dim FilesMD5() As String = New String(0) {}
                        Dim MyPathFileMD5 As String
                        MyPathFileMD5 = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Global.ApplicationContext.ConfigLocations.UserFileName, "MD5ReferenceFile", "Directory", False)

                        If CalneZa.DialogModule.ApriFile(AppForms.AppContext.MainFormContainer.frmMDI, FilesMD5, MessageTexts.DialogTexts.GetText("OPEN_COMPAREMD5_TITLE", "STANDARD_OPEN"), "", "MD5", MyPathFileMD5, "", False) Then

                            Dim MyFileName As String = ""
                            Dim MyExt As String = ""
                            ' dividi_nome_file splits the chosen path and writes its directory
                            ' back into MyPathFileMD5, and that directory is what gets saved to
                            ' the settings.
                            CalneZa.FileModule.dividi_nome_file(FilesMD5(0), MyPathFileMD5, MyFileName, MyExt)
                            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Global.ApplicationContext.ConfigLocations.UserFileName, "MD5ReferenceFile", "Directory", MyPathFileMD5, False, False)

                            Dim realMD5 As String = IO.File.ReadAllText(FilesMD5(0))

                            ' Message 187 is shown on a mismatch and 188 on a match. If the open
                            ' dialog is cancelled, message 186 is shown instead.
                            If hexMD5 <> realMD5 Then
                                Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 187, Nothing)
                            Else
                                Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 188, Nothing)
                            End If
                        Else
                            Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 186, Nothing)
                        End If
                    Else


                        If MyIndexDescrittore >= 0 Then
                            ' The checked descriptor is verified against the device before its
                            ' offsets are loaded for naming and checksum handling.
                            VerificaIlDescrittoreSelezionatoECU(MyadoDeviceDs, ComSelezionata, DeviceGridHelper.LastByteValue, MyIndiceTabella, MyaddressEnd, Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString))
                        End If 'If MyIndexDescrittore >= 0 Then

                        Dim MyDescrittore As New CalneZa.OggettoDescrittoreClass
                        Dim MyCheckSumDescrittore As New CalneZa.OggettoDescrittoreClass
                        ' Without a descriptor this stays at 1024. With one, it becomes the
                        ' descriptor's byte length. It is passed to the file-name dialog and must
                        ' be above 0 for a header update.
                        Dim MyPosizioneInizioBufferCheckSum As Integer = 1024
                        Dim MyDescrittoreNonDefault As Boolean = False
                        If MyIndexDescrittore >= 0 Then
                            DeviceGridHelper.TryLoadOffsetAndLength(MyadoDeviceDs, Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString), MyDescrittore)
                            ' The checksum descriptor is loaded separately, with its subtype, from
                            ' the same descriptor name. Its subtype, start and length drive the
                            ' checksum correction further down.
                            MyPosizioneInizioBufferCheckSum = MyDescrittore.lunghezza_in_bytes.QByte
                            DeviceGridHelper.TryLoadCalibrationWithSubType(MyadoDeviceDs, Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString), MyCheckSumDescrittore)
                            MyDescrittoreNonDefault = True
                        End If
                        Dim Result As String
                        Dim SavedExt As String
                        ' LastByteValue 2 never gets a suggested name. Otherwise the software name
                        ' is read from the device at block start plus the descriptor's start
                        ' offset, for the descriptor's length. Only the name part is kept after
                        ' splitting off version and date.
                        If DeviceGridHelper.LastByteValue = 2 Then
                            MyIniName = ""
                        ElseIf MyDescrittore.lunghezza_in_bytes.QByte > 0 Then
                            MyIniName = DeviceHelpers.ReadSoftwareName(ComSelezionata, MyAddressBlockStart.ReadOnlyAddressValue + MyDescrittore.byte_inizio.QByte, MyDescrittore.lunghezza_in_bytes.QByte)
                            Dim NomeSoftware As String = ""
                            Dim VersioneSoftware As String = ""
                            Dim DataSoftware As String = ""
                            CalneZa.BriraLix.IsolaPartiNomeTabella(MyIniName, NomeSoftware, VersioneSoftware, DataSoftware)
                            MyIniName = NomeSoftware
                        Else
                            MyIniName = ""
                        End If
                        MyIniName &= "        "
                        Result = _pathText
                        ' A per-LastByteValue default extension saved from an earlier receive
                        ' overrides _pathText. The extension of the chosen file is written back to
                        ' the same key after a successful save.
                        SavedExt = StartupModule.SharedData.Carica_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Global.ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "DefaultEXT" & CStr(DeviceGridHelper.LastByteValue).Trim, False).Trim
                        If SavedExt <> "" Then Result = SavedExt
                        NomeFileCalibrazione = Chiedi_nome_file_calibrazione_ricevuta(MyIniName, Result, DeviceGridHelper.GetDataFileExtension(DeviceGridHelper.LastByteValue), MyPosizioneInizioBufferCheckSum)

                        If NomeFileCalibrazione <> "" Then
                            ' DoEvents lets the form repaint after the file dialog closes, before
                            ' the long save and correction steps start.
                            Application.DoEvents()
                            Dim lngLunghezzaEffettivaCalibrazione As Integer
                            Dim lngCustomAddressSpaceRead As Integer = 0
                            Dim ErrorustomSpace As Boolean = False
                            lngLunghezzaEffettivaCalibrazione = -1
                            ' The S-record extension sets the minimum record kind: .S19 gives 0,
                            ' .S28 gives 1 and .S37 gives 2, following their 16, 24 and 32-bit
                            ' address widths. Any other extension leaves -1, which skips the
                            ' address-space step entirely.
                            Dim MyEXTTable As String = UCase("." & CalneZa.FileModule.GetExtension(NomeFileCalibrazione))
                            Select Case MyEXTTable
                                Case ".S19"  'mantis 2071
                                    lngLunghezzaEffettivaCalibrazione = 0
                                Case ".S28"
                                    lngLunghezzaEffettivaCalibrazione = 1
                                Case ".S37"
                                    lngLunghezzaEffettivaCalibrazione = 2
                            End Select
                            If lngLunghezzaEffettivaCalibrazione >= 0 Then
                                ' The block start also sets a minimum: above 65536 it needs 1, and
                                ' above 16777216 it needs 2. The larger of the two minimums wins.
                                ' For example, a .S19 name with a start of 100000 is raised to 1.
                                If MyAddressBlockStart.ReadOnlyAddressValue > 65536 Then lngCustomAddressSpaceRead = 1
                                If MyAddressBlockStart.ReadOnlyAddressValue > 16777216 Then lngCustomAddressSpaceRead = 2

                                If lngLunghezzaEffettivaCalibrazione < lngCustomAddressSpaceRead Then lngLunghezzaEffettivaCalibrazione = lngCustomAddressSpaceRead
                                ' The selected record type is returned into TipoRecordS. If
                                ' ErrorustomSpace comes back True, clearing the file name cancels
                                ' the save and every later step guarded by a non-empty name.
                                TipoRecordS = DorroLio.EFIDbModule.CustomAddressSpace(MessageTexts.DialogTexts.AppMenuFile, StartupModule.LanguageCode, lngLunghezzaEffettivaCalibrazione, lngCustomAddressSpaceRead, ErrorustomSpace)
                                Application.DoEvents()
                            End If
                            If ErrorustomSpace = True Then
                                NomeFileCalibrazione = ""
                            Else
                                ' A header update needs a descriptor, the name-and-date option
                                ' enabled, a LastByteValue other than 2 and a positive descriptor
                                ' length. When confirmation is enabled, the prompt defaults to No.
                                If MyDescrittoreNonDefault And StartupModule.NameAndDateChangeEnabled = 1 And Not (DeviceGridHelper.LastByteValue = 2) And MyPosizioneInizioBufferCheckSum > 0 Then
                                    AggiornaIntestazione = True
                                    If StartupModule.NameAndDateChangeConfirmationEnabled = 1 Then
                                        AggiornaIntestazione = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 91, {vbCrLf & CalneZa.FileModule.GetFileWithoutExt(NomeFileCalibrazione)}) = MsgBoxResult.Yes
                                    End If
                                    If AggiornaIntestazione Then
                                        Dim TMP_MacAddress As String = ""
                                        Dim TMP_CambioMappa As String = ""
                                        Dim TMP_InitMappa As String = ""
                                        ' AggiornaIntestazione receives Buffer before the first
                                        ' save, so whatever it writes into the buffer ends up in
                                        ' the saved file. Its three output strings are not used
                                        ' here.
                                        Call CalneZa.ECTCalibrationMethods.AggiornaIntestazioneBufferTabella(CalneZa.FileModule.GetFileWithoutExt(NomeFileCalibrazione), MyDescrittore.lunghezza_in_bytes.QByte, MyDescrittore.byte_inizio.QByte, Buffer, TMP_MacAddress, TMP_CambioMappa, TMP_InitMappa)
                                    End If
                                Else
                                    AggiornaIntestazione = False
                                End If

                                'Salvo comunque il buffer ricevuto
                                Dim MyDescrittTmp As String = ""
                                If MyIndexDescrittore >= 0 Then MyDescrittTmp = Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString)
                                Dim ErroreAlert As String = ""
                                ' The buffer is always saved once here, after any header change
                                ' and before the learn, boost and checksum steps. If the save
                                ' fails, the name is cleared after message 225, which stops the
                                ' later steps and the MD5 file.
                                If TalvaLor.CalibrationModule.SalvaBuffer(MyAddressBlockStart.ReadOnlyAddressValue, NomeFileCalibrazione, Buffer, TipoRecordS + 2, blnBinaryFormatEnable, MyRomFilePath, MyDescrittTmp, ErroreAlert) = False Then
                                    Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 225, {ErroreAlert})
                                    NomeFileCalibrazione = ""
                                End If
                            End If 'If ErrorustomSpace Then
                        Else
                            Application.DoEvents()
                        End If 'If NomeFileCalibrazione <> ""


                        ' Only LastByteValue 1 gets learn, boost and checksum post-processing.
                        ' Other types only get the notes editor and the saved default extension.
                        If DeviceGridHelper.LastByteValue = 1 Then

                            If NomeFileCalibrazione <> "" Then
                                Dim MyDescrittoreCheckSum As Byte()

                                ' Learn corrections need a checked descriptor, a consistent learn
                                ' link for the device and learn enabled. This condition also
                                ' guarantees the descriptor index used in the call at the end of
                                ' the branch.
                                If MyIndexDescrittore >= 0 AndAlso StartupModule.SharedData.AlmenoUnaCalibrazionePrincipaleHaUnCollegamentoaUnaTabellaDiLearnConIndirizzoConsistente(IndexInListDevice) AndAlso StartupModule.LearnEnabled = 1 Then
                                    ' KnockNLMapValues is sized to one element before the offset
                                    ' search fills both arrays.
                                    ReDim Preserve KnockNLMapValues(0)
                                    Call Trova_gli_Offset_delle_Tabelle_di_Iniezione_Attive(ComSelezionata, MyAddressBlockStart.ReadOnlyAddressValue, MyDtMemoryMap, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), KnockNLMapValues, TinjMapValues)
                                    OffsetsMiscelati = ""
                                    If UBound(TinjMapValues) > 0 Then
                                        For IndiceAddressMapKnock = 0 To UBound(TinjMapValues)
                                            If TinjMapValues(IndiceAddressMapKnock) = 1 Then
                                                ' Each entry equal to 1 adds its 1-based position.
                                                ' For example, {1,0,1} builds " 1, 3," because Str
                                                ' puts a leading space before positive numbers, and
                                                ' dropping the last comma gives "Tinj Map: 1, 3".
                                                OffsetsMiscelati = OffsetsMiscelati & Str(IndiceAddressMapKnock + 1) & ","
                                            End If
                                        Next IndiceAddressMapKnock
                                        If OffsetsMiscelati = "" Then
                                            OffsetsMiscelati = vbCrLf & "No Tinj Map"
                                        Else
                                            OffsetsMiscelati = vbCrLf & "Tinj Map:" & Strings.Left(OffsetsMiscelati, Len(OffsetsMiscelati) - 1)
                                        End If
                                    End If
                                    Dim ShowMessages(0) As String
                                    ShowMessages(0) = OffsetsMiscelati
                                    intRisposta = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo, 24, ShowMessages)
                                    Application.DoEvents()

                                    ' Both Yes and Ok are treated as consent, since ShowMessage
                                    ' returns the button pressed for whatever style the message is
                                    ' set to.
                                    If intRisposta = MsgBoxResult.Yes Or intRisposta = MsgBoxResult.Ok Then
                                        NomeCampo = "XAV_OffsetTypeMapValue"
                                        StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, ComSelezionata, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), NomeCampo, MyaddressOffsetMap)
                                        Dim MyAddressLearn As CalneZa.AddressS
                                        Dim MyValoreLetto As UInt64 = MyMapType
                                        ' One item is read from the offset-map address, and the
                                        ' value read is taken back into MyMapType. That value
                                        ' decides whether the 3D injection map path is used.
                                        StartupModule.ServerNodes(0).ECTCommObj.SCO_ReadDataCAN(JalriRia.MainFormController._isDeviceMode, ComSelezionata, MyaddressOffsetMap, 1, ReadDataLength, MyValoreLetto, BufferRicevuto)
                                        MyMapType = MyValoreLetto
                                        'mantis 2740
                                        numberOfBrkT = 1 'default value in non class 2 devices
                                        ' For map type 2, the arrays are replaced by a single
                                        ' active entry whose KnockNL value holds the 3D map
                                        ' address. The breakpoint count then comes from NumBrkT
                                        ' when that column exists, and stays 1 otherwise.
                                        If MyMapType = 2 Then
                                            NomeCampo = "XAV_OffsetTInjMap3DValue"
                                            If StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, ComSelezionata, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), NomeCampo, MyaddressTinj3D) Then
                                                TinjMapValues = New Integer(0) {}
                                                TinjMapValues(0) = 1
                                                KnockNLMapValues = New Integer(0) {}
                                                KnockNLMapValues(0) = CInt(MyaddressTinj3D)
                                                If MyDtMemoryMap.Columns.Contains("NumBrkT") = True Then
                                                    numberOfBrkT = CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkT")))
                                                End If
                                            End If
                                        End If

                                        Dim KnockLearningOffetChiamataSWBITS As Byte
                                        Dim KnockLearningOffetChiamataSWNZ As Byte

                                        If MyDtMemoryMap.Columns.Contains("FuelLearnValueSize") = True Then
                                            KnockLearningOffetChiamataSWBITS = CByte(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("FuelLearnValueSize")))
                                        End If
                                        ' Both value sizes must be 1 or 2. A missing column leaves
                                        ' 0, which is forced to 1, as is any other out-of-range
                                        ' value.
                                        If KnockLearningOffetChiamataSWBITS < 1 Or KnockLearningOffetChiamataSWBITS > 2 Then
                                            'errore e assumo i bit
                                            KnockLearningOffetChiamataSWBITS = 1
                                        End If


                                        If MyDtMemoryMap.Columns.Contains("TInjValueSize") = True Then
                                            KnockLearningOffetChiamataSWNZ = CByte(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("TInjValueSize")))
                                        End If
                                        If KnockLearningOffetChiamataSWNZ < 1 Or KnockLearningOffetChiamataSWNZ > 2 Then
                                            'errore e assumo i bit
                                            KnockLearningOffetChiamataSWNZ = 1
                                        End If
                                        MyAddressLearn = New CalneZa.AddressS
                                        StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, ComSelezionata, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), "XA_LearnStartAddress", LearnStartAddress)
                                        MyAddressLearn.SetAddress(LearnStartAddress)
                                        ' The learn corrections get the saved file, its format and
                                        ' record type, the learn start address and the row's
                                        ' offsets and breakpoint counts. Val turns empty fields
                                        ' into 0. Buffer and the header flag are passed as well.
                                        EFFETTUARE_CORREZIONI_DI_LEARN(NomeFileCalibrazione, blnBinaryFormatEnable, TipoRecordS + 2, ComSelezionata, MyRomFilePath, Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString), MyAddressBlockStart.ReadOnlyAddressValue, MyAddressLearn.ReadOnlyAddressValue, CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("OffsetTInjLim"))), CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("OffsetTInjLearn"))), CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkX"))), CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkY"))), numberOfBrkT, TinjMapValues, KnockNLMapValues, CpVersion, KnockLearningOffetChiamataSWBITS, KnockLearningOffetChiamataSWNZ, AggiornaIntestazione, Buffer)
                                    End If
                                End If


                                ' Boost learning needs both boost breakpoint counts above 0 and
                                ' both boost address fields non-empty, and it also asks the user.
                                If CInt(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkXBoost")) > 0 And CInt(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkYBoost")) > 0 And CStr(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("XA_StartBoostAddress")) <> "" And CStr(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("XAV_OffsetBoostMapValue")) <> "" Then
                                    If (StartupModule.LearnEnabled = 1) Then
                                        intRisposta = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo, 90, Nothing)
                                        Application.DoEvents()

                                        If (intRisposta = MsgBoxResult.Yes) Or (intRisposta = MsgBoxResult.Ok) Then

                                            Dim NumBrkXBoost, NumBrkYBoost As Integer
                                            Dim BoostLearningOffet As UInt64

                                            NumBrkXBoost = CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkXBoost")))
                                            NumBrkYBoost = CInt(Val(ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1)("NumBrkYBoost")))

                                            'obtain the boost address by the data acquired with MyAddres
                                            NomeCampo = "XA_StartBoostAddress"
                                            Dim xdnMemoryAddSWDataset As String = ""
                                            Dim MyBoostAddress As UInt64

                                            ' The boost address is read from the static table
                                            ' position named by the row's offline field. It is
                                            ' then moved on by the X and Y breakpoint counts, so
                                            ' 5000 with 8 and 6 breakpoints gives 5014.
                                            StartupModule.ServerNodes(0).ECTCommObj.GetOffLineAddressFromDbAndField(StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ComSelezionata).ElfOriented, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), NomeCampo, xdnMemoryAddSWDataset, OffLineOffset, -1)
                                            StartupModule.ServerNodes(0).ECTCommObj.SCO_get_valore_da_posizione_tab_statica(True, ComSelezionata, xdnMemoryAddSWDataset, MyBoostAddress)

                                            MyBoostAddress = MyBoostAddress + NumBrkXBoost + NumBrkYBoost

                                            NomeCampo = "XAV_OffsetBoostMapValue"
                                            StartupModule.ServerNodes(0).ECTCommObj.ValoreSToAssoluto(JalriRia.MainFormController._isDeviceMode, ComSelezionata, ThrowAwayRowsArrayDeviceNew_D(MyIndiceTabella - 1), NomeCampo, BoostLearningOffet)
                                            Dim XA_StartCalib As UInt64 = MyAddressBlockStart.ReadOnlyAddressValue
                                            Dim MyDescrittoreBoost As String = ""
                                            If MyIndexDescrittore >= 0 Then MyDescrittoreBoost = Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString)
                                            ' The boost correction gets the same file, format and
                                            ' record type as the learn step, plus the block start
                                            ' as its calibration base and the boost offset read
                                            ' just above.
                                            EFFETTUARE_CORREZIONI_DI_BOOST_LEARN(NomeFileCalibrazione, blnBinaryFormatEnable, TipoRecordS + 2, MyAddressBlockStart.ReadOnlyAddressValue, ComSelezionata, MyRomFilePath, MyDescrittoreBoost, MyBoostAddress, NumBrkXBoost, NumBrkYBoost, XA_StartCalib, BoostLearningOffet, CpVersion, AggiornaIntestazione, Buffer)
                                        End If
                                    End If
                                End If

                                'mantis 3672
                                'correzione tabelle checksum
                                MyDescrittoreCheckSum = New Byte() {}

                                If MyCheckSumDescrittore IsNot Nothing Then
                                    Dim ChkSum As New ECTCheckSumProvider.CheckSum
                                    ' CalculateCheckSum computes over Buffer, which now holds any
                                    ' header change, using the checksum descriptor's subtype and
                                    ' start. It returns the checksum bytes and CalculatedChecksum.
                                    Dim ResultOk As Boolean = ChkSum.CalculateCheckSum(CType(MyCheckSumDescrittore.SubType, ECTCheckSumProvider.CheckSum.CheckSumTypeId), Buffer, MyCheckSumDescrittore.byte_inizio.QByte, MyDescrittoreCheckSum, CalculatedChecksum)
                                    If ResultOk Then
                                        Dim NumericChekSum As Integer = 0
                                        ' Only a 2-byte checksum gets a numeric value, read
                                        ' little-endian before any reversal: bytes {0x34,0x12}
                                        ' give 0x1234. Checksums of any other length leave both
                                        ' numbers at 0, so they compare equal and no prompt
                                        ' appears.
                                        If MyDescrittoreCheckSum.Length = 2 Then
                                            NumericChekSum = (MyDescrittoreCheckSum(0) + (MyDescrittoreCheckSum(1) * 256))
                                        End If
                                        If StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ComSelezionata).LSBMSB Then
                                        Else
                                            ' When the device is not LSB-first, the computed bytes
                                            ' are reversed into device order. That order is what
                                            ' gets written into the buffer later.
                                            Array.Reverse(MyDescrittoreCheckSum)
                                        End If

                                        Dim MemoryPositionCheckSum(UBound(MyDescrittoreCheckSum)) As Byte

                                        ' The stored checksum is read from the buffer at the
                                        ' descriptor's start and length. Reversing it under the
                                        ' same flag puts it back in the same order used for the
                                        ' computed value, so the two numbers can be compared.
                                        Call CalneZa.ECTCalibrationMethods.LeggiCheckSumBufferTabella(Buffer, MemoryPositionCheckSum, MyCheckSumDescrittore.lunghezza_in_bytes.QByte, MyCheckSumDescrittore.byte_inizio.QByte)

                                        If StartupModule.ServerNodes(0).ECTCommObj.DevIDVAR(ComSelezionata).LSBMSB Then
                                        Else
                                            Array.Reverse(MemoryPositionCheckSum)
                                        End If

                                        Dim NumericChekSum2 As Integer = 0
                                        If MemoryPositionCheckSum.Length = 2 Then
                                            NumericChekSum2 = (MemoryPositionCheckSum(0) + (MemoryPositionCheckSum(1) * 256))
                                        End If

                                        Dim lEntrato As Boolean = NumericChekSum2 <> NumericChekSum
                                        If lEntrato Then
                                            ' A mismatch asks before patching, with No as the
                                            ' default. Equal values skip both the patch and the
                                            ' second save.
                                            lEntrato = CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, 92, {vbCrLf & CalneZa.FileModule.GetFileWithoutExt(NomeFileCalibrazione)}) = MsgBoxResult.Yes
                                        End If

                                        If lEntrato Then

                                            ' The computed bytes, already in device order,
                                            ' overwrite the checksum field in Buffer. The whole
                                            ' buffer is then saved again over the same file with
                                            ' the same address, record type and format.
                                            Call CalneZa.ECTCalibrationMethods.AggiornaCheckSumBufferTabella(Buffer, MyDescrittoreCheckSum, MyCheckSumDescrittore.lunghezza_in_bytes.QByte, MyCheckSumDescrittore.byte_inizio.QByte)

                                            Dim MyDescrittore2 As String = ""
                                            If MyIndexDescrittore >= 0 Then MyDescrittore2 = Trim(Me.DescriptorsList.Items(MyIndexDescrittore).ToString)
                                            Dim TMP_ErrorMsg As String = ""
                                            If TalvaLor.CalibrationModule.SalvaBuffer(MyAddressBlockStart.ReadOnlyAddressValue, NomeFileCalibrazione, Buffer, TipoRecordS + 2, blnBinaryFormatEnable, MyRomFilePath, MyDescrittore2, TMP_ErrorMsg) = False Then
                                                Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.OkOnly, 225, {TMP_ErrorMsg})
                                                NomeFileCalibrazione = ""
                                            End If
                                        End If


                                    Else
                                        ' If the checksum calculation fails, CalculatedChecksum is
                                        ' shown in a critical message and the file keeps its
                                        ' stored checksum.
                                        Call CalneZa.MessageModule.MessageBoxHelper.ShowMessage(AppForms.AppContext.MainFormContainer.frmMDI, MessageTexts.DialogTexts.AppMenuFile, MessageTexts.DialogTexts.CommonMenuFile, StartupModule.LanguageCode, MsgBoxStyle.Critical, 95, {CStr(CalculatedChecksum)})

                                    End If
                                End If

                                ' After post-processing, the notes editor opens for the file, and
                                ' the chosen extension becomes the default for this LastByteValue.
                                DeviceGridHelper.EditNotesInRtfEditor(NomeFileCalibrazione)
                                StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Global.ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "DefaultEXT" & CStr(DeviceGridHelper.LastByteValue).Trim, System.IO.Path.GetExtension(NomeFileCalibrazione), False, False)
                            End If 'If NomeFileCalibrazione <> "" Then

                        ElseIf NomeFileCalibrazione <> "" Then
                            DeviceGridHelper.EditNotesInRtfEditor(NomeFileCalibrazione)
                            StartupModule.SharedData.Salva_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, Global.ApplicationContext.ConfigLocations.UserFileName, "MemoryInterface", "DefaultEXT" & CStr(DeviceGridHelper.LastByteValue).Trim, System.IO.Path.GetExtension(NomeFileCalibrazione), False, False)
                        End If

                        If NomeFileCalibrazione <> "" And StartupModule.Md5CalculationEnabled = 1 Then
                            ' The digest file name is the full calibration path with ".MD5"
                            ' appended, keeping the original extension. It is written only when
                            ' MD5 calculation is enabled and the file name has not been cleared by
                            ' a failed save.
                            Call System.IO.File.WriteAllText(NomeFileCalibrazione & ".MD5", hexMD5)
                        End If
                    End If 'If OnlyGetMD5 Then

                End If 'If ReadCalibrationRam(...) = True Then

            End If
        End If
        ' This is the normal exit. Every early return after the DataSet is created disposes it
        ' too.
        MyadoDeviceDs.Dispose()
    End Sub

End Class


End Namespace
