' Summarises one device's input DataSet into a single row of a "Devices" table: flags for optional
' features, CAN and line settings, version parts, validation state and counts of calibrations and
' binaries. FillDeviceRow reads the input tables directly. For each of the three calibration kinds
' it selects the MemoryMap rows of that kind and passes them to
' RicavaInsiemi_download_upload_editable_exportable. That routine returns the downloadable,
' uploadable, editable and exportable subsets, and only their lengths are stored in the row. Any
' failure while filling is caught and logged, so the row keeps whatever columns were written
' before the failure. The constructor creates the XML helper and the dataset cache; Dispose only
' records that the object has been disposed.
Imports System.Data.SqlClient
Imports System.IO
Imports CalneZa.StringModule
Imports GallaNor.Interface_SO_Functions
Imports CalneZa
Imports ECTSCLibrary2.ClassDirectory
Imports ECTSCLibrary2.VersionModule
Imports ECTSCLibrary2.UIDModule
Namespace Global.DorroLio

Partial Public Class EvmeLor
    Implements IDisposable

#Region "Initialization"
    ''' <summary>
    ''' Set to True by Dispose(Boolean), which leaves it True on every later call.
    ''' </summary>
    Protected disposed As Boolean = False
    Private _disableSettingWrite As Boolean = False

    Private _deviceCount As Integer = -1
    Private _errorCount As Integer = 0
    Private _fileMissingStatus As Integer = -999
    ''' <summary>
    ''' Field initializers run before the body of Sub New, so the installation folder is resolved
    ''' once for each instance as it is constructed.
    ''' </summary>
    Private _applicationFolder As String = GET_Directory_Installation_ECT("")

    ''' <summary>
    ''' Creates the XML helper and the dataset cache, sized for ten entries, used elsewhere in the
    ''' class.
    ''' </summary>
    Sub New()
        _localXmlHandler = New XMLClass()

        _datasetCache = New CalneZa.DatasetDictionary(10) ' cache per 10 input file diversi

    End Sub

#End Region


    ''' <summary>
    ''' Copies device information from RecordInput into row indice of Appl_Ds's "Devices" table. The
    ''' row is fetched outside the Try, so a missing table or an out-of-range index reaches the
    ''' caller. Every later failure is swallowed by the catch. caricaTipoECUREALMENTE only decides
    ''' whether a failure is also written to the error log. CaricaInfoCalibrazioni only decides
    ''' whether OscilloscopeEnable is written.
    ''' </summary>
    Private Sub FillDeviceRow(Appl_Ds As DataSet, indice As Integer, ByVal RecordInput As DataSet, caricaTipoECUREALMENTE As Boolean, CaricaInfoCalibrazioni As Boolean)


        Dim Record As DataRow = Appl_Ds.Tables("Devices").Rows(indice)

        Try

            ' The four version parts come from row 0. If Version exists but has no rows, or a part
            ' is not numeric, the exception ends the fill at the catch and leaves every later
            ' column unwritten.
            If RecordInput.Tables.Contains("Version") Then
                Record.Item("Version_Major") = CInt(RecordInput.Tables("Version").Rows(0).Item("Major"))
            End If
            If RecordInput.Tables.Contains("Version") Then
                Record.Item("Version_Minor") = CInt(RecordInput.Tables("Version").Rows(0).Item("Minor"))
            End If
            If RecordInput.Tables.Contains("Version") Then
                Record.Item("Version_Build") = CInt(RecordInput.Tables("Version").Rows(0).Item("Build"))
            End If
            If RecordInput.Tables.Contains("Version") Then
                Record.Item("Version_Revision") = CInt(RecordInput.Tables("Version").Rows(0).Item("Revision"))
            End If




            ' Description comes from the Italian "Descrizione" column of TabCan row 0. It can be
            ' overwritten further down by the ELFData name override.
            If RecordInput.Tables.Contains("TabCan") Then
                Record.Item("Description") = CStr(RecordInput.Tables("TabCan").Rows(0).Item("Descrizione"))
            ElseIf RecordInput.Tables.Contains("TabCan") Then
                Record.Item("Description") = CStr(RecordInput.Tables("TabCan").Rows(0).Item("Descrizione"))
            End If

            ' The two extended-ID flags are copied as they are, while the IDs are converted to
            ' strings. Each column is written only when the input has it, so absent columns keep
            ' the row's previous value.
            If RecordInput.Tables.Contains("CAN_Id") Then
                If RecordInput.Tables("CAN_Id").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                    Record.Item("App_Extended_CAN_Id_Flag") = RecordInput.Tables("CAN_Id").Rows(0).Item("App_Extended_CAN_Id_Flag")
                End If
                If RecordInput.Tables("CAN_Id").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                    Record.Item("Kernel_Extended_CAN_Id_Flag") = RecordInput.Tables("CAN_Id").Rows(0).Item("Kernel_Extended_CAN_Id_Flag")
                End If
                If RecordInput.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                    Record.Item("ToEcu_App_CAN_Id") = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id"))
                End If
                If RecordInput.Tables("CAN_Id").Columns.Contains("App_CAN_Id") Then
                    Record.Item("App_CAN_Id") = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("App_CAN_Id"))
                End If

                ' CAN_Id_List is only examined inside the CAN_Id block, so MultiDevice (set later
                ' from CAN_Id_List alone) can be True while these two columns are not written.
                ' Each list is the CAN_Id value followed by every list row's value, each followed
                ' by a space. For example, "7E0" plus list rows "7E1" and "7E2" gives "7E0 7E1 7E2
                ' ", with a trailing space.
                If RecordInput.Tables.Contains("CAN_Id_List") Then ' multidevice
                    Dim fisso As String = ""
                    Dim mobile As String = ""
                    If RecordInput.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                        fisso = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("ToEcu_App_CAN_Id")) & " "
                    End If
                    If RecordInput.Tables("CAN_Id").Columns.Contains("App_CAN_Id") Then
                        mobile = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("App_CAN_Id")) & " "
                    End If
                    ' A column missing from CAN_Id_List leaves that string holding only the base
                    ' ID. A column missing from both tables leaves it empty.
                    For Each ROW As DataRow In RecordInput.Tables("CAN_Id_List").Rows
                        If RecordInput.Tables("CAN_Id_List").Columns.Contains("ToEcu_App_CAN_Id") Then
                            fisso = fisso & CStr(ROW("ToEcu_App_CAN_Id")) & " "
                        End If
                        If RecordInput.Tables("CAN_Id_List").Columns.Contains("App_CAN_Id") Then
                            mobile = mobile & CStr(ROW("App_CAN_Id")) & " "
                        End If
                    Next
                    Record.Item("ToEcu_App_CAN_Id_MultiDevice") = fisso
                    Record.Item("App_CAN_Id_MultiDevice") = mobile
                End If

                If RecordInput.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                    Record.Item("ToEcu_Kernel_CAN_Id") = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("ToEcu_Kernel_CAN_Id"))
                End If
                If RecordInput.Tables("CAN_Id").Columns.Contains("Kernel_CAN_Id") Then
                    Record.Item("Kernel_CAN_Id") = CStr(RecordInput.Tables("CAN_Id").Rows(0).Item("Kernel_CAN_Id"))
                End If
            End If

            ' CommunicationLineSettings takes precedence over CANLineSettings. When neither table
            ' exists, the bit rate and line columns are not touched. Missing rate columns default
            ' to 1000.
            If RecordInput.Tables.Contains("CommunicationLineSettings") Then
                Dim can_bitRate As Integer = 1000
                Dim can_KernelBitRate As Integer = 1000
                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                    can_bitRate = CInt(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("BitRate"))
                End If
                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                    can_KernelBitRate = CInt(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("BitRate_Kernel"))
                End If
                ' The configured rates are stored as strings, while the applied rates below are
                ' stored as integers.
                Record.Item("BitRate") = CStr(can_bitRate)
                Record.Item("BitRate_Kernel") = CStr(can_KernelBitRate)

                ' Applied rates fall back to the configured ones. For example, BitRate 500 with no
                ' Applied_BitRate column stores "500" and 500, while Applied_BitRate 250 stores
                ' "500" and 250.
                Dim can_Applied_bitRate As Integer = can_bitRate
                Dim can_Applied_KernelBitRate As Integer = can_KernelBitRate
                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                    can_Applied_bitRate = CInt(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate"))
                End If
                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                    can_Applied_KernelBitRate = CInt(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("Applied_BitRate_Kernel"))
                End If
                Record.Item("Applied_BitRate") = can_Applied_bitRate
                Record.Item("Applied_BitRate_Kernel") = can_Applied_KernelBitRate

                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                    Record.Item("Line") = CStr(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("Line"))
                End If
                If RecordInput.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                    Record.Item("Line_Kernel") = CStr(RecordInput.Tables("CommunicationLineSettings").Rows(0).Item("Line_Kernel"))
                End If

            ElseIf RecordInput.Tables.Contains("CANLineSettings") Then
                ' parti fisse
                Dim can_bitRate As Integer = 1000
                Dim can_KernelBitRate As Integer = 1000
                If RecordInput.Tables("CANLineSettings").Columns.Contains("BitRate") Then
                    can_bitRate = CInt(RecordInput.Tables("CANLineSettings").Rows(0).Item("BitRate"))
                End If
                If RecordInput.Tables("CANLineSettings").Columns.Contains("BitRate_Kernel") Then
                    can_KernelBitRate = CInt(RecordInput.Tables("CANLineSettings").Rows(0).Item("BitRate_Kernel"))
                End If
                Record.Item("BitRate") = CStr(can_bitRate)
                Record.Item("BitRate_Kernel") = CStr(can_KernelBitRate)

                ' CANLineSettings carries no applied-rate columns, so the applied rates always
                ' mirror the configured ones in this branch.
                Dim can_Applied_bitRate As Integer = can_bitRate
                Dim can_Applied_KernelBitRate As Integer = can_KernelBitRate
                Record.Item("Applied_BitRate") = can_Applied_bitRate
                Record.Item("Applied_BitRate_Kernel") = can_Applied_KernelBitRate

                ' This table only describes CAN, so both lines are fixed to "CAN" rather than
                ' read.
                Record.Item("Line") = "CAN"
                Record.Item("Line_Kernel") = "CAN"
            End If

            ' These feature flags depend only on whether the table exists, not on how many rows it
            ' has.
            Record.Item("Reset") = RecordInput.Tables.Contains("Reset")
            Record.Item("DiagReset") = RecordInput.Tables.Contains("TabDiagReset")
            Record.Item("DiagOut") = RecordInput.Tables.Contains("TabDiagOUT")
            Record.Item("CounterReset") = RecordInput.Tables.Contains("TabCounterReset")
            Record.Item("Datalogger") = RecordInput.Tables.Contains("TabDatalogger")
            Record.Item("EngineOnOff") = RecordInput.Tables.Contains("TabEngineOnOff")
            ' When CaricaInfoCalibrazioni is False, OscilloscopeEnable keeps whatever value the
            ' row already had.
            If CaricaInfoCalibrazioni Then
                Record.Item("OscilloscopeEnable") = RecordInput.Tables.Contains("TabOscilloscope")
            End If
            Record.Item("MultiDevice") = RecordInput.Tables.Contains("CAN_Id_List")


            ' DownloadAddresses, unlike the flags above, needs the table to contain at least one
            ' row.
            If RecordInput.Tables.Contains("TabDownloadAddresses") Then
                Record.Item("DownloadAddresses") = RecordInput.Tables("TabDownloadAddresses").Rows.Count > 0
            Else
                Record.Item("DownloadAddresses") = False
            End If

            ' The four MemoryMap flags are cleared first, so each becomes True only when at least
            ' one row meets its condition. Across rows the result acts as a logical OR.
            Record.Item("ConfigMap") = False
            Record.Item("Learn") = False
            Record.Item("LearnProg") = False
            Record.Item("LearnEnable") = False

            If RecordInput.Tables.Contains("MemoryMap") Then
                For Each RecordMemoryMap As DataRow In RecordInput.Tables("MemoryMap").Rows
                    ' CBool and CInt on a DBNull cell throw. That ends the fill at the catch with
                    ' these flags possibly half-set.
                    If CInt(RecordMemoryMap("CalibrationType")) = 3 Then
                        Record.Item("ConfigMap") = True
                    End If
                    If CBool(RecordMemoryMap("LearnEnable")) Then
                        Record.Item("Learn") = True
                    End If
                    If StringaNonNull(RecordMemoryMap, "XA_LearnStartAddress") <> "" Then
                        Record.Item("LearnProg") = True
                    End If
                    If StringaNonNull(RecordMemoryMap, "XA_EnableAddress") <> "" Then
                        Record.Item("LearnEnable") = True
                    End If
                Next
            End If

            If RecordInput.Tables.Contains("MemoryMap") Then
                ' Str on a positive number adds a leading space, so the filter reads "ToDeviceVia=
                ' 2", which the DataTable expression parser accepts. The same rows feed
                ' NewKernelExtensions below.
                Record.Item("NewKernel") = RecordInput.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2))).Length > 0
            Else
                Record.Item("NewKernel") = False
            End If

            ' The protocol version is converted to Byte, so a value above 255 raises an overflow
            ' that ends the fill at the catch. Without the table or the column, the version is 0.
            If RecordInput.Tables.Contains("TabCan") Then
                If RecordInput.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    Dim protocolVersion As Byte = CByte(RecordInput.Tables("TabCan").Rows(0).Item("ProtocolVersion"))
                    Record.Item("ProtocolVersion") = protocolVersion
                Else
                    Record.Item("ProtocolVersion") = 0
                End If
            ElseIf RecordInput.Tables.Contains("TabCan") Then
                If RecordInput.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    Dim protocolVersion As Byte = CByte(RecordInput.Tables("TabCan").Rows(0).Item("ProtocolVersion"))
                    Record.Item("ProtocolVersion") = protocolVersion
                Else
                    Record.Item("ProtocolVersion") = 0
                End If
            Else
                Record.Item("ProtocolVersion") = 0
            End If

            ' SingleECU is set to True by every call, whatever the input.
            Record.Item("SingleECU") = True

            ' ricava le info sulle calibrazioni

            Dim RigheCalibrazioni As DataRow() = New DataRow() {}
            ' Main calibrations are MemoryMap rows of CalibrationType 1, ordered by Counter.
            ' Without MemoryMap the array stays empty, so every main count below becomes 0 instead
            ' of failing.
            If RecordInput.Tables.Contains("MemoryMap") Then
                RigheCalibrazioni = RecordInput.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(1)), "Counter ASC")
            End If

            If RecordInput.Tables.Contains("CalibrationTypes") Then
                ' The descriptor categories match the kind codes passed to the splitting routine
                ' below: 1 for main, 3 for setup and 2 for learn.
                Record.Item("MainCalibrationDescriptorsCount") = RecordInput.Tables("CalibrationTypes").Select("Category=" & Str(CByte(1))).Length
                Record.Item("SetupCalibrationDescriptorsCount") = RecordInput.Tables("CalibrationTypes").Select("Category=" & Str(CByte(3))).Length
                Record.Item("LearnCalibrationDescriptorsCount") = RecordInput.Tables("CalibrationTypes").Select("Category=" & Str(CByte(2))).Length
            Else
                Record.Item("MainCalibrationDescriptorsCount") = 0
                Record.Item("SetupCalibrationDescriptorsCount") = 0
                Record.Item("LearnCalibrationDescriptorsCount") = 0
            End If

            ' This counts every main calibration. Each subset count below can be smaller, and a
            ' row can belong to several subsets.
            Record.Item("MainCalibrationsCount") = RigheCalibrazioni.Length

            '--- filtro le calibrazioni a seconda che siano uploadable o meno, in maniera conforme alla funzione di download e upload globale
            ' per il segmento downloadable
            Dim RigheCalibrazioniDownloadable As DataRow() = New DataRow() {}

            ' per il segmento uploadable
            Dim RigheCalibrazioniUploadable As DataRow() = New DataRow() {}

            ' per il segmento editable
            Dim RigheCalibrazioniEditable As DataRow() = New DataRow() {}

            ' per il segmento exportable
            Dim RigheCalibrazioniExportable As DataRow() = New DataRow() {}

            ' The four output arrays start empty, and the routine only resizes one when a row
            ' matches. A subset with no matches therefore comes back with length 0, never Nothing.
            RicavaInsiemi_download_upload_editable_exportable(RigheCalibrazioni, 1, RigheCalibrazioniDownloadable, RigheCalibrazioniUploadable, RigheCalibrazioniEditable, RigheCalibrazioniExportable)

            Dim DownloadableCount = RigheCalibrazioniDownloadable.Length
            Dim UploadableCount = RigheCalibrazioniUploadable.Length
            Dim EditableCount = RigheCalibrazioniEditable.Length
            Dim ExportableCount = RigheCalibrazioniExportable.Length

            Record.Item("UploadableMainCalibrationCount") = UploadableCount
            Record.Item("DownloadableMainCalibrationCount") = DownloadableCount
            Record.Item("EditableMainCalibrationCount") = EditableCount
            Record.Item("S19HEXExportableMainCalibrationCount") = ExportableCount

            Dim RigheCalibrazioniSetup As DataRow() = New DataRow() {}
            If RecordInput.Tables.Contains("MemoryMap") Then
                ' Setup calibrations are CalibrationType 3, split with category 3.
                RigheCalibrazioniSetup = RecordInput.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(3)), "Counter ASC")
            End If

            Record.Item("SetupCalibrationsCount") = RigheCalibrazioniSetup.Length

            '--- filtro le calibrazioni a seconda che siano uploadable o meno, in maniera conforme alla funzione di download e upload globale
            ' per il segmento downloadable
            Dim RigheCalibrazioniDownloadableSetup As DataRow() = New DataRow() {}

            ' per il segmento uploadable
            Dim RigheCalibrazioniUploadableSetup As DataRow() = New DataRow() {}

            ' per il segmento editable
            Dim RigheCalibrazioniEditableSetup As DataRow() = New DataRow() {}

            ' per il segmento exportable
            Dim RigheCalibrazioniExportableSetup As DataRow() = New DataRow() {}

            RicavaInsiemi_download_upload_editable_exportable(RigheCalibrazioniSetup, 3, RigheCalibrazioniDownloadableSetup, RigheCalibrazioniUploadableSetup, RigheCalibrazioniEditableSetup, RigheCalibrazioniExportableSetup)

            Dim DownloadableCountSetup = RigheCalibrazioniDownloadableSetup.Length
            Dim UploadableCountSetup = RigheCalibrazioniUploadableSetup.Length
            Dim EditableCountSetup = RigheCalibrazioniEditableSetup.Length
            Dim ExportableCountSetup = RigheCalibrazioniExportableSetup.Length

            Record.Item("UploadableSetupCalibrationCount") = UploadableCountSetup
            Record.Item("DownloadableSetupCalibrationCount") = DownloadableCountSetup
            Record.Item("EditableSetupCalibrationCount") = EditableCountSetup
            Record.Item("S19HEXExportableSetupCalibrationCount") = ExportableCountSetup

            Dim RigheCalibrazioniLearn As DataRow() = New DataRow() {}
            If RecordInput.Tables.Contains("MemoryMap") Then
                ' Learn calibrations are CalibrationType 2, split with category 2.
                RigheCalibrazioniLearn = RecordInput.Tables("MemoryMap").Select("CalibrationType=" & Str(CByte(2)), "Counter ASC")
            End If

            Record.Item("LearnCalibrationsCount") = RigheCalibrazioniLearn.Length

            '--- filtro le calibrazioni a seconda che siano uploadable o meno, in maniera conforme alla funzione di download e upload globale
            ' per il segmento downloadable
            Dim RigheCalibrazioniDownloadableLearn As DataRow() = New DataRow() {}

            ' per il segmento uploadable
            Dim RigheCalibrazioniUploadableLearn As DataRow() = New DataRow() {}

            ' per il segmento editable
            Dim RigheCalibrazioniEditableLearn As DataRow() = New DataRow() {}

            ' per il segmento exportable
            Dim RigheCalibrazioniExportableLearn As DataRow() = New DataRow() {}

            RicavaInsiemi_download_upload_editable_exportable(RigheCalibrazioniLearn, 2, RigheCalibrazioniDownloadableLearn, RigheCalibrazioniUploadableLearn, RigheCalibrazioniEditableLearn, RigheCalibrazioniExportableLearn)

            Dim DownloadableCountLearn = RigheCalibrazioniDownloadableLearn.Length
            Dim UploadableCountLearn = RigheCalibrazioniUploadableLearn.Length
            Dim EditableCountLearn = RigheCalibrazioniEditableLearn.Length
            Dim ExportableCountLearn = RigheCalibrazioniExportableLearn.Length

            Record.Item("UploadableLearnCalibrationCount") = UploadableCountLearn
            Record.Item("DownloadableLearnCalibrationCount") = DownloadableCountLearn
            Record.Item("EditableLearnCalibrationCount") = EditableCountLearn
            Record.Item("S19HEXExportableLearnCalibrationCount") = ExportableCountLearn

            ' MapMerge looks only at the first main calibration in Counter order. A TogetherWith
            ' value on any later row has no effect.
            Record.Item("MapMerge") = False
            If RigheCalibrazioni.Length > 0 Then
                If StringaNonNull(RigheCalibrazioni(0), "TogetherWith") <> "" Then
                    Record.Item("MapMerge") = True
                End If
            End If

            Dim binaries As DataRow() = New DataRow() {}
            If RecordInput.Tables.Contains("MemoryMap") Then
                ' Binaries are the MemoryMap rows of CalibrationType 0. They are counted but not
                ' passed to the splitting routine.
                binaries = RecordInput.Tables("MemoryMap").Select("(CalibrationType=0)")
            End If

            Record.Item("BinariesCount") = binaries.Length

            Dim conta_bin_per_file_con_srecordInfo = 0
            For Each Row As DataRow In binaries
                ' The exportable rule for binaries matches the one the splitting routine uses for
                ' calibrations. All three SRecord columns must exist and be non-empty. A DBNull
                ' cell makes CStr throw and ends the fill at the catch.
                If Row.Table.Columns.Contains("SRecordStartAddress") And Row.Table.Columns.Contains("SRecordMaxSize") And Row.Table.Columns.Contains("SRecordFill") Then
                    If CStr(Row("SRecordStartAddress")) <> "" And CStr(Row("SRecordMaxSize")) <> "" And CStr(Row("SRecordFill")) <> "" Then
                        conta_bin_per_file_con_srecordInfo = conta_bin_per_file_con_srecordInfo + 1
                    End If
                End If
            Next

            Record.Item("S19HEXExportableBinaryCount") = conta_bin_per_file_con_srecordInfo


            Dim PotentiometerEnable As Boolean = False
            If RecordInput.Tables.Contains("Channels") Then
                ' ricerca di almeno un canale con potenziometro

                Record.Item("AsapEnable") = RecordInput.Tables("Channels").Columns.Contains("ASAPName")

                ' guarda la proprietà type dei channels per vedere se ce n'è almeno uno con type dispari
                Dim Conta01 As Integer = RecordInput.Tables("Channels").Rows.Count
                Dim c As Integer
                ' The scan stops at the first odd Type. For example, Types 4, 6 and 3 set
                ' PotentiometerEnable on the third row. Mod keeps the sign of its left operand, so
                ' a negative odd Type gives -1 and does not count.
                For c = 1 To Conta01
                    If CInt(RecordInput.Tables("Channels").Rows(c - 1)("Type")) Mod 2 = 1 Then
                        PotentiometerEnable = True
                        Exit For
                    End If
                Next
            Else
                PotentiometerEnable = False
            End If
            Record.Item("PotentiometerEnable") = PotentiometerEnable

            ' NewKernelExtensions is rebuilt on every call by prefixing each ID with ";". For
            ' example, IDs 5 and 7 give ";5;7", with a leading separator. No matching rows leave
            ' it as an empty string.
            Record.Item("NewKernelExtensions") = ""
            If RecordInput.Tables.Contains("MemoryMap") Then
                For Each MapKernelExtensionRecord As DataRow In RecordInput.Tables("MemoryMap").Select("ToDeviceVia=" & Str(CByte(2)))
                    Record.Item("NewKernelExtensions") = CStr(Record.Item("NewKernelExtensions")) & ";" & CStr(MapKernelExtensionRecord.Item("ID"))
                Next
            End If

            ' aggiornamento nome da ELF
            If RecordInput.Tables.Contains("ELFData") Then
                ' An empty name in ELFData leaves the row alone. Otherwise the two names are
                ' compared ignoring case, and only a real difference replaces the name
                ' (upper-cased) and the Description taken earlier from TabCan.
                If CStr(RecordInput.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices)) <> "" Then
                    If UCase(CStr(Record.Item(ElfEstNameIndevices))) <> UCase(CStr(RecordInput.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices))) Then
                        ' ATTENZIONE: questo è un override del nome in sede di estrazione da pacchetto
                        Record.Item(ElfEstNameIndevices) = UCase(CStr(RecordInput.Tables("ELFData").Rows(0).Item(ElfEstNameIndevices)))
                        Record.Item("Description") = CStr(RecordInput.Tables("ELFData").Rows(0).Item("ELFIDStringValue"))
                    End If
                End If
            End If

            ' MC_LSBMSB is a required column whenever Microchip exists, while
            ' MC_ForceTSAddressToMSBLSB is optional and defaults to False.
            If RecordInput.Tables.Contains("Microchip") Then
                Record.Item("MC_LSBMSB") = CBool(RecordInput.Tables("Microchip").Rows(0).Item("MC_LSBMSB"))

                If RecordInput.Tables("Microchip").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                    Record.Item("MC_ForceTSAddressToMSBLSB") = CBool(RecordInput.Tables("Microchip").Rows(0).Item("MC_ForceTSAddressToMSBLSB"))
                Else
                    Record.Item("MC_ForceTSAddressToMSBLSB") = False
                End If
            Else
                Record.Item("MC_LSBMSB") = False
                Record.Item("MC_ForceTSAddressToMSBLSB") = False
            End If

            ' Both validation flags default to False when ValidationResult is absent, and both
            ' read row 0 when it is present.
            If RecordInput.Tables.Contains("ValidationResult") Then
                Record.Item("FullyValidated") = CBool(RecordInput.Tables("ValidationResult").Rows(0).Item("OverallValidationResult"))
            Else
                Record.Item("FullyValidated") = False
            End If

            If RecordInput.Tables.Contains("ValidationResult") Then
                Record.Item("DescriptorsAreValidated") = CBool(RecordInput.Tables("ValidationResult").Rows(0).Item("CalibrationsValidationResult"))
            Else
                Record.Item("DescriptorsAreValidated") = False
            End If
        Catch ex As Exception

            ' The exception is not rethrown, so callers continue with a row filled up to the
            ' failing step. The device path is logged only when caricaTipoECUREALMENTE is True.
            SuperDebugPrint("catch: " & ex.Message)
            If caricaTipoECUREALMENTE Then
                InstantErrorLog("XML with incomplete information:" & GetDevice_PathAndCompleteName(indice), True)
            End If
        End Try

        ' This only drops the local reference; the DataRow stays in the Devices table with all its
        ' writes.
        Record = Nothing

    End Sub

#Region "IDisposable Support"
    ''' <summary>
    ''' Sets the disposed flag on the first and on every later call, and does nothing else with the
    ''' disposing argument.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)


        If Not Me.disposed Then

        End If
        Me.disposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this instance once Dispose has
        ' been called.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Dato l'insieme delle righe di calibrazione, ricava i sottoinsiemi delle righe downloadable, uploadable, editable ed exportable.
    ''' </summary>
    ''' <param name="RigheCalibrazioni_in">Le righe della MemoryMap dalle quali ricavare i sottoinsiemi</param>
    ''' <param name="Categoria">La categoria di calibrazione (Main, Learn o Setup)</param>
    ''' <param name="RigheCalibrazioniDownloadable_out">l'insieme delle righe downloadable</param>
    ''' <param name="RigheCalibrazioniUploadable_out">l'insieme delle righe uploadable</param>
    ''' <param name="RigheCalibrazioniEditable_out">l'insieme delle righe editable</param>
    ''' <param name="RigheCalibrazioniExportable_out">l'insieme delle righe exportable</param>
    Public Sub RicavaInsiemi_download_upload_editable_exportable(RigheCalibrazioni_in As DataRow(),
                                                                 Categoria As Integer,
                                                                 ByRef RigheCalibrazioniDownloadable_out As DataRow(),
                                                                 ByRef RigheCalibrazioniUploadable_out As DataRow(),
                                                                 ByRef RigheCalibrazioniEditable_out As DataRow(),
                                                                 ByRef RigheCalibrazioniExportable_out As DataRow())

        ' Each counter is also the current length of its output array. Every match grows that
        ' ByRef array by one with ReDim Preserve and stores the row at the new last index, so each
        ' output keeps input order. A set with no matches leaves the caller's array as it was
        ' passed.
        Dim Downloadable_Count As Integer = 0 ' ha la valenza di Indice 1-based dell'array RigheCalibrazioniDwonload dentro la routine
        Dim Uploadable_Count As Integer = 0          ' ha la valenza di Indice 1-based dell'array RigheCalibrazioniUpload dentro la routine
        Dim Editable_Count As Integer = 0            ' ha la valenza di Indice 1-based nell'array delle editable
        Dim Exportable_Count As Integer = 0          ' ha la valenza di Indice 1-based nell'array delle exportable

        ' The four tests are independent of each other, so one row can be downloadable,
        ' uploadable, editable and exportable at the same time. Convert.ToByte on a DBNull or
        ' out-of-range ToDeviceVia throws, and the exception reaches the caller.
        For Each Riga As DataRow In RigheCalibrazioni_in
            ' la downloadibility è definita qui a priori per ogni riga
            ' l'uploadibility è definita qui a priori per ogni riga

            Select Case Convert.ToByte(Riga.Item("ToDeviceVia"))
                ' ToDeviceVia 1 and 4 make a row uploadable with no further check.
                Case 1
                    ' va d'upload per certo
                    Uploadable_Count = Uploadable_Count + 1
                    ReDim Preserve RigheCalibrazioniUploadable_out(Uploadable_Count - 1)
                    RigheCalibrazioniUploadable_out(Uploadable_Count - 1) = Riga
                Case 2
                    ' This test looks at the whole DataSet the row belongs to, not at the row
                    ' itself. Every row with ToDeviceVia 2 from the same input therefore gets the
                    ' same answer.
                    If Riga.Table.DataSet.Tables.Contains("PrgProgrammerHeader") Then ' prima modifica - da elfs con programmeer header
                        Uploadable_Count = Uploadable_Count + 1
                        ReDim Preserve RigheCalibrazioniUploadable_out(Uploadable_Count - 1)
                        RigheCalibrazioniUploadable_out(Uploadable_Count - 1) = Riga
                    End If
                Case 4
                    ' va d'upload per certo
                    Uploadable_Count = Uploadable_Count + 1
                    ReDim Preserve RigheCalibrazioniUploadable_out(Uploadable_Count - 1)
                    RigheCalibrazioniUploadable_out(Uploadable_Count - 1) = Riga
                Case 0
                    ' For ToDeviceVia 0 the PermanentWrite address columns replace the normal ones
                    ' whenever the start column exists. Either way a start address plus a stop
                    ' address or a size is required. For example, start "100", stop "" and size
                    ' "40" qualifies, while an empty start never does.
                    If Riga.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite") Then
                        ' VB's And and Or evaluate both sides, so all three columns are read even
                        ' when the start address is empty. A DBNull in any of them makes CStr
                        ' throw.
                        If CStr(Riga("XA_AMMStartAddress_PermanentWrite")) <> "" _
                        And (CStr(Riga("XA_AMMStopAddress_PermanentWrite")) <> "" _
                        Or CStr(Riga("XAV_SizeValue_PermanentWrite")) <> "") Then
                            Uploadable_Count = Uploadable_Count + 1
                            ReDim Preserve RigheCalibrazioniUploadable_out(Uploadable_Count - 1)
                            RigheCalibrazioniUploadable_out(Uploadable_Count - 1) = Riga
                        End If
                    Else
                        If CStr(Riga("XA_AMMStartAddress")) <> "" _
                        And (CStr(Riga("XA_AMMStopAddress")) <> "" _
                        Or CStr(Riga("XAV_SizeValue")) <> "") Then
                            Uploadable_Count = Uploadable_Count + 1
                            ReDim Preserve RigheCalibrazioniUploadable_out(Uploadable_Count - 1)
                            RigheCalibrazioniUploadable_out(Uploadable_Count - 1) = Riga
                        End If
                    End If
                ' ToDeviceVia 5 and any other value never make a row uploadable.
                Case 5 'deve rimanere così!! potrebbero non arrivare al dispositivo spare
                Case Else
            End Select

            ' Downloadability ignores ToDeviceVia. It defaults to allowed when
            ' ReadableByApplication is absent, and then needs the normal start address plus a stop
            ' address or a size. A row with only a start address is neither downloadable nor, for
            ' ToDeviceVia 0, uploadable.
            Dim DA_Download As Boolean = True
            If Riga.Table.Columns.Contains("ReadableByApplication") Then
                DA_Download = CBool(Riga.Item("ReadableByApplication"))
            End If
            If DA_Download Then
                ' 4590 modifica per trattare le righe dove entrambi i tempi d'upload sono vuoti, ossia c'è solo il primo indirizzo, di queste righe non si
                ' ricava un bel niente, e non vanno neanche d'upload. Ci sono da gestire qui le downloadable.
                If CStr(Riga("XA_AMMStartAddress")) <> "" _
                And (CStr(Riga("XA_AMMStopAddress")) <> "" _
                Or CStr(Riga("XAV_SizeValue")) <> "") Then
                    Downloadable_Count = Downloadable_Count + 1
                    ReDim Preserve RigheCalibrazioniDownloadable_out(Downloadable_Count - 1)
                    RigheCalibrazioniDownloadable_out(Downloadable_Count - 1) = Riga
                End If
            End If

            ' Editable needs the row's own Editable flag and at least one CalibrationTypes row of
            ' the given category. The category check is dataset-wide, so with no CalibrationTypes
            ' table, or no row of that category, nothing is editable.
            If CBool(Riga.Item("Editable")) Then

                If (Riga.Table.DataSet.Tables.Contains("CalibrationTypes")) Then
                    ' Trim removes the leading space that Str adds to positive numbers, so the
                    ' filter reads "Category=1".
                    If (Riga.Table.DataSet.Tables("CalibrationTypes").Select("Category=" & Trim(Str(Categoria))).Length > 0) Then
                        Editable_Count = Editable_Count + 1
                        ReDim Preserve RigheCalibrazioniEditable_out(Editable_Count - 1)
                        RigheCalibrazioniEditable_out(Editable_Count - 1) = Riga

                    End If

                End If
            End If

            ' The same three-column SRecord test counts exportable binaries in FillDeviceRow. It
            ' keeps the two exportable counts consistent with each other.
            If Riga.Table.Columns.Contains("SRecordStartAddress") And Riga.Table.Columns.Contains("SRecordMaxSize") And Riga.Table.Columns.Contains("SRecordFill") Then
                If CStr(Riga("SRecordStartAddress")) <> "" And CStr(Riga("SRecordMaxSize")) <> "" And CStr(Riga("SRecordFill")) <> "" Then
                    Exportable_Count = Exportable_Count + 1
                    ReDim Preserve RigheCalibrazioniExportable_out(Exportable_Count - 1)
                    RigheCalibrazioniExportable_out(Exportable_Count - 1) = Riga
                End If

            End If

        Next

    End Sub

End Class
End Namespace
