' Fills one row of the Devices table from a dataset read for that device, and belongs to the
' IDisposable EvmeLor class. FillDeviceRow looks only at which tables and columns ReadedSet holds,
' then derives version, CAN, bit-rate, feature, validation and count columns from them. It splits
' the main, setup and learn rows of MemoryMap into four sets through
' ricavaInsiemi_download_upload_editable_exportable and stores only the size of each set. Any
' exception stops the filling part way, so columns assigned before it keep their new values and
' the rest keep their old ones. The constructor builds the helpers the class needs, and Dispose
' only marks the instance as disposed.
Imports RemotableInterfaceLib

Partial Public Class EvmeLor
    Implements IDisposable

    ''' <summary>
    ''' Dispose(Boolean) sets this after its first run, so its If block runs at most once however
    ''' often Dispose is called.
    ''' </summary>
    Protected disposed As Boolean = False

    'Private member variables
    Private RegistryWritesDisabled As Boolean = False
    Private LockedFileResult As Int32 = -1
    Private OpenFileResult As Int32 = 0
    Private MissingFileResult As Int32 = -999

    '--------------------------------------------------------------------------------------------
    Private Sub FillDeviceRow(ByVal CurrSet As DataSet, _
     ByVal DevIndex As Int32, _
     ByVal ReadedSet As DataSet, _
     ByVal WriteLogAllowed As Boolean, _
     ByVal OscilloscopeForMe As Boolean)

        'aggiorna il set passato con i valori relativi al device numero DevIndex. ReadedSet viene utilizzato come "sorgente" per leggere i valori da mettere negli attributi, mentre CurrSet viene utilizzato per settare i valori

        Dim nr As DataRow
        ' This lookup is outside the Try, so a DevIndex beyond the Devices rows throws to the
        ' caller and is not logged by the Catch below.
        nr = CurrSet.Tables("Devices").Rows(DevIndex)

        Try
            'mette i vari attributi
            If ReadedSet.Tables.Contains("Version") = True Then
                ' Only row 0 of Version is read. If the table exists with no rows, Rows(0) throws,
                ' control jumps to the Catch, and every later column of nr keeps its previous
                ' value.
                nr("Version_Major") = CInt(ReadedSet.Tables("Version").Rows(0)("Major"))
            End If
            If ReadedSet.Tables.Contains("Version") = True Then
                nr("Version_Minor") = CInt(ReadedSet.Tables("Version").Rows(0)("Minor"))
            End If
            If ReadedSet.Tables.Contains("Version") = True Then
                nr("Version_Build") = CInt(ReadedSet.Tables("Version").Rows(0)("Build"))
            End If
            If ReadedSet.Tables.Contains("Version") = True Then
                nr("Version_Revision") = CInt(ReadedSet.Tables("Version").Rows(0)("Revision"))
            End If
            ' The description taken here can be replaced further down by the ELF identification
            ' string when ELFData carries a different name.
            If ReadedSet.Tables.Contains("TabCan") = True Then
                nr("Description") = CStr(ReadedSet.Tables("TabCan").Rows(0)("Descrizione"))
            ElseIf ReadedSet.Tables.Contains("TabCan") = True Then
                nr("Description") = CStr(ReadedSet.Tables("TabCan").Rows(0)("Descrizione"))
            End If
            ' Each CAN column is copied only when it exists, so a missing column leaves that field
            ' of nr as it was. The two flags are copied as raw values, while the identifiers go
            ' through CStr.
            If ReadedSet.Tables.Contains("CAN_Id") = True Then
                If ReadedSet.Tables("CAN_Id").Columns.Contains("App_Extended_CAN_Id_Flag") Then
                    nr("App_Extended_CAN_Id_Flag") = ReadedSet.Tables("CAN_Id").Rows(0)("App_Extended_CAN_Id_Flag")
                End If
                If ReadedSet.Tables("CAN_Id").Columns.Contains("Kernel_Extended_CAN_Id_Flag") Then
                    nr("Kernel_Extended_CAN_Id_Flag") = ReadedSet.Tables("CAN_Id").Rows(0)("Kernel_Extended_CAN_Id_Flag")
                End If
                If ReadedSet.Tables("CAN_Id").Columns.Contains("ToEcu_App_CAN_Id") Then
                    nr("ToEcu_App_CAN_Id") = CStr(ReadedSet.Tables("CAN_Id").Rows(0)("ToEcu_App_CAN_Id"))
                End If
                If ReadedSet.Tables("CAN_Id").Columns.Contains("App_CAN_Id") Then
                    nr("App_CAN_Id") = CStr(ReadedSet.Tables("CAN_Id").Rows(0)("App_CAN_Id"))
                End If
                If ReadedSet.Tables("CAN_Id").Columns.Contains("ToEcu_Kernel_CAN_Id") Then
                    nr("ToEcu_Kernel_CAN_Id") = CStr(ReadedSet.Tables("CAN_Id").Rows(0)("ToEcu_Kernel_CAN_Id"))
                End If
                If ReadedSet.Tables("CAN_Id").Columns.Contains("Kernel_CAN_Id") Then
                    nr("Kernel_CAN_Id") = CStr(ReadedSet.Tables("CAN_Id").Rows(0)("Kernel_CAN_Id"))
                End If
            End If

            ' CommunicationLineSettings wins over CANLineSettings when both exist, because the
            ' ElseIf is never tested once this branch runs.
            If ReadedSet.Tables.Contains("CommunicationLineSettings") Then
                ' Nuova modalità
                Dim BitRate, BitRate_Kernel As Integer
                ' A missing rate column falls back to 1000. For example, a table with BitRate 500
                ' and no BitRate_Kernel stores "500" and "1000" as the strings and 500 and 1000 as
                ' the applied rates.
                BitRate = 1000
                BitRate_Kernel = 1000
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate") Then
                    BitRate = CInt(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("BitRate"))
                End If
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("BitRate_Kernel") Then
                    BitRate_Kernel = CInt(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("BitRate_Kernel"))
                End If

                ' Per retro compatibilità con X-Manager: che legge solo il campo stringa
                nr("BitRate") = CStr(BitRate)
                nr("BitRate_Kernel") = CStr(BitRate_Kernel)

                ' The applied rates start from the configured rates, so they equal them unless the
                ' table has its own Applied columns.
                Dim Applied_BitRate, Applied_BitRate_Kernel As Integer
                Applied_BitRate = BitRate
                Applied_BitRate_Kernel = BitRate_Kernel
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate") Then
                    Applied_BitRate = CInt(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate"))
                End If
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("Applied_BitRate_Kernel") Then
                    Applied_BitRate_Kernel = CInt(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("Applied_BitRate_Kernel"))
                End If
                nr("Applied_BitRate") = Applied_BitRate
                nr("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                ' Line and Line_Kernel are written only when their columns exist, so unlike the
                ' legacy branch no default line name is set here.
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("Line") Then
                    nr("Line") = CStr(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("Line"))
                End If
                If ReadedSet.Tables("CommunicationLineSettings").Columns.Contains("Line_Kernel") Then
                    nr("Line_Kernel") = CStr(ReadedSet.Tables("CommunicationLineSettings").Rows(0)("Line_Kernel"))
                End If
            ElseIf ReadedSet.Tables.Contains("CANLineSettings") Then
                ' Per retro-compatibilità con il formato del TSW
                Dim BitRate, BitRate_Kernel As Integer
                ' The legacy table has no applied-rate or line columns: the applied rates copy the
                ' configured ones and both lines are fixed to "CAN".
                BitRate = 1000
                BitRate_Kernel = 1000
                If ReadedSet.Tables("CANLineSettings").Columns.Contains("BitRate") Then
                    BitRate = CInt(ReadedSet.Tables("CANLineSettings").Rows(0)("BitRate"))
                End If
                If ReadedSet.Tables("CANLineSettings").Columns.Contains("BitRate_Kernel") Then
                    BitRate_Kernel = CInt(ReadedSet.Tables("CANLineSettings").Rows(0)("BitRate_Kernel"))
                End If

                ' Per retro compatibilità con X-Manager: che legge solo il campo stringa
                nr("BitRate") = CStr(BitRate)
                nr("BitRate_Kernel") = CStr(BitRate_Kernel)

                Dim Applied_BitRate, Applied_BitRate_Kernel As Integer
                Applied_BitRate = BitRate
                Applied_BitRate_Kernel = BitRate_Kernel

                nr("Applied_BitRate") = Applied_BitRate
                nr("Applied_BitRate_Kernel") = Applied_BitRate_Kernel

                nr("Line") = "CAN"
                nr("Line_Kernel") = "CAN"
            End If

            ' These feature flags depend only on whether the table exists. A table with zero rows
            ' still sets the flag to True.
            nr("Reset") = ReadedSet.Tables.Contains("Reset")
            nr("DiagReset") = ReadedSet.Tables.Contains("TabDiagReset")
            nr("DiagOut") = ReadedSet.Tables.Contains("TabDiagOUT")
            nr("CounterReset") = ReadedSet.Tables.Contains("TabCounterReset")
            nr("Datalogger") = ReadedSet.Tables.Contains("TabDatalogger")
            nr("EngineOnOff") = ReadedSet.Tables.Contains("TabEngineOnOff")
            ' When OscilloscopeForMe is False the column is not written at all, so it keeps
            ' whatever value the row already held.
            If OscilloscopeForMe Then
                nr("OscilloscopeEnable") = ReadedSet.Tables.Contains("TabOscilloscope")
            End If
            ' Unlike the flags above, this one also needs at least one row in the table.
            If ReadedSet.Tables.Contains("TabDownloadAddresses") = True Then
                nr("DownloadAddresses") = (ReadedSet.Tables("TabDownloadAddresses").Rows.Count > 0)
            Else
                nr("DownloadAddresses") = False
            End If
            ' These four flags are cleared first so that the loop below acts as an OR over all
            ' MemoryMap rows: any one matching row turns a flag on, and nothing turns it off
            ' again.
            nr("ConfigMap") = False
            nr("Learn") = False
            nr("LearnProg") = False
            nr("LearnEnable") = False
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                For Each x As DataRow In ReadedSet.Tables("MemoryMap").Rows
                    ' CInt and CBool throw on a DBNull value, which would send control to the
                    ' Catch with the remaining columns not yet filled.
                    If CInt(x("CalibrationType")) = CalibrationType.ConfigurationMap Then
                        nr("ConfigMap") = True
                    End If
                    If CBool(x("LearnEnable")) = True Then
                        nr("Learn") = True
                    End If
                    If CalneZa.StringModule.StringaNonNull(x, "XA_LearnStartAddress") <> "" Then
                        nr("LearnProg") = True
                    End If
                    If CalneZa.StringModule.StringaNonNull(x, "XA_EnableAddress") <> "" Then
                        nr("LearnEnable") = True
                    End If
                Next
            End If
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                ' True when at least one MemoryMap row goes to the device through the kernel. The
                ' same filter is used again below to build NewKernelExtensions.
                nr("NewKernel") = ReadedSet.Tables("MemoryMap").Select("ToDeviceVia=" & Str(RUN_CommType_Obsoleta.SerialECU_via_Kernel)).Length > 0
            Else
                nr("NewKernel") = False
            End If

            ' SingleECU must exist as a column whenever TabCan exists, because it is read without
            ' a Contains check. ProtocolVersion is optional and defaults to 0. CByte throws for
            ' values outside 0 to 255.
            If ReadedSet.Tables.Contains("TabCan") = True Then
                nr("SingleECU") = CBool(ReadedSet.Tables("TabCan").Rows(0)("SingleECU"))
                If ReadedSet.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    nr("ProtocolVersion") = CByte(ReadedSet.Tables("TabCan").Rows(0)("ProtocolVersion"))
                Else
                    nr("ProtocolVersion") = 0
                End If
            ElseIf ReadedSet.Tables.Contains("TabCan") = True Then
                nr("SingleECU") = CBool(ReadedSet.Tables("TabCan").Rows(0)("SingleECU"))
                If ReadedSet.Tables("TabCan").Columns.Contains("ProtocolVersion") Then
                    nr("ProtocolVersion") = CByte(ReadedSet.Tables("TabCan").Rows(0)("ProtocolVersion"))
                Else
                    nr("ProtocolVersion") = 0
                End If
            Else
                ' With no TabCan table at all, both values fall back to their defaults.
                nr("SingleECU") = False
                nr("ProtocolVersion") = 0
            End If

            'conta le mappe di calibrazione
            Dim CalRows(-1) As DataRow
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                ' Sorting by Counter ascending matters: the MapMerge test below looks only at
                ' CalRows(0), the main calibration with the lowest Counter.
                CalRows = ReadedSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationType.GlobalAndMapCalibration), "Counter ASC")
            End If
            ' Descriptor counts come from the CalibrationTypes table, one Select per category.
            ' They are counted apart from the MemoryMap rows used for the calibration counts.
            If ReadedSet.Tables.Contains("CalibrationTypes") = True Then
                Dim Main_Count, Setup_Count, Learn_Count As Int32
                Main_Count = ReadedSet.Tables("CalibrationTypes").Select("Category=" & Str(CalCategory.MAIN_CATEGORY)).Length
                Setup_Count = ReadedSet.Tables("CalibrationTypes").Select("Category=" & Str(CalCategory.SETUP_CATEGORY)).Length
                Learn_Count = ReadedSet.Tables("CalibrationTypes").Select("Category=" & Str(CalCategory.LEARN_CATEGORY)).Length
                nr("MainCalibrationDescriptorsCount") = Main_Count
                nr("SetupCalibrationDescriptorsCount") = Setup_Count
                nr("LearnCalibrationDescriptorsCount") = Learn_Count
            Else
                nr("MainCalibrationDescriptorsCount") = 0 'il conteggio delle mappe è comunque stabilito dalle entries del MemoryMap.
                nr("SetupCalibrationDescriptorsCount") = 0
                nr("LearnCalibrationDescriptorsCount") = 0
            End If
            ' CalRows was declared with upper bound -1, an empty array, so without a MemoryMap
            ' table this stores 0 rather than failing.
            nr("MainCalibrationsCount") = CalRows.Length

            '1201; II maschera Configurazione
            Dim TmpDownloadableCalibrations_ToDeviceVia_4_AMMStartAddress_PermanentWrite(-1) As DataRow
            ' Each of these arrays starts empty. The helper resizes one only when it adds a row,
            ' so an untouched array gives a Length of 0.
            Dim TmpUploadableCalibrations(-1) As DataRow
            Dim TmpEditableCalibrations(-1) As DataRow
            Dim TmpExportableCalibrations(-1) As DataRow
            ' The main rows are checked against category 1 in CalibrationTypes. That number
            ' decides only whether the helper counts any of these rows as editable.
            ricavaInsiemi_download_upload_editable_exportable(CalRows, 1, TmpDownloadableCalibrations_ToDeviceVia_4_AMMStartAddress_PermanentWrite, TmpUploadableCalibrations, TmpEditableCalibrations, TmpExportableCalibrations)
            Dim DownloadableCalibration_Lenght As Integer = TmpDownloadableCalibrations_ToDeviceVia_4_AMMStartAddress_PermanentWrite.Length()
            Dim UploadableCalibration_Lenght As Integer = TmpUploadableCalibrations.Length()
            Dim EditableCalibration_Lenght As Integer = TmpEditableCalibrations.Length()
            Dim ExportableCalibration_Lenght As Integer = TmpExportableCalibrations.Length()

            ' Only the sizes of the four sets are kept in the row. The arrays themselves are
            ' dropped when the method returns.
            nr("UploadableMainCalibrationCount") = UploadableCalibration_Lenght
            nr("DownloadableMainCalibrationCount") = DownloadableCalibration_Lenght
            nr("EditableMainCalibrationCount") = EditableCalibration_Lenght
            nr("S19HEXExportableMainCalibrationCount") = ExportableCalibration_Lenght

            Dim SetupRows(-1) As DataRow
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                ' Setup calibrations are the MemoryMap rows of type ConfigurationMap, in Counter
                ' order. The same type also sets the ConfigMap flag above.
                SetupRows = ReadedSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationType.ConfigurationMap), "Counter ASC")
            End If
            nr("SetupCalibrationsCount") = SetupRows.Length

            Dim TmpDownloadableSetupCalibration(-1), TmpUploadableSetupCalibration(-1), TmpEditableSetupCalibration(-1), TmpExportableSetupCalibration(-1) As DataRow
            ' Setup rows are split with category 3.
            ricavaInsiemi_download_upload_editable_exportable(SetupRows, 3, TmpDownloadableSetupCalibration, TmpUploadableSetupCalibration, TmpEditableSetupCalibration, TmpExportableSetupCalibration)
            Dim DownloadableSetupCalibration_Lenght As Integer = TmpDownloadableSetupCalibration.Length()
            Dim UploadableSetupCalibration_Lenght As Integer = TmpUploadableSetupCalibration.Length()
            Dim EditableSetupCalibration_Lenght As Integer = TmpEditableSetupCalibration.Length()
            Dim ExportableSetupCalibration_Lenght As Integer = TmpExportableSetupCalibration.Length()

            nr("UploadableSetupCalibrationCount") = UploadableSetupCalibration_Lenght
            nr("DownloadableSetupCalibrationCount") = DownloadableSetupCalibration_Lenght
            nr("EditableSetupCalibrationCount") = EditableSetupCalibration_Lenght
            nr("S19HEXExportableSetupCalibrationCount") = ExportableSetupCalibration_Lenght

            Dim LearnRows(-1) As DataRow
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                ' Learn calibrations are selected the same way, by the Learn calibration type.
                LearnRows = ReadedSet.Tables("MemoryMap").Select("CalibrationType=" & Str(CalibrationType.Learn), "Counter ASC")
            End If
            nr("LearnCalibrationsCount") = LearnRows.Length()

            Dim TmpUploadableCalibration(-1), TmpDownloadableCalibration(-1), TmpEditableCalibration(-1), TmpExportableCalibration(-1) As DataRow
            ' Learn rows use category 2. The arrays are passed in the helper's parameter order
            ' (download, upload, edit, export), which is not the order they were declared in.
            ricavaInsiemi_download_upload_editable_exportable(LearnRows, 2, TmpDownloadableCalibration, TmpUploadableCalibration, TmpEditableCalibration, TmpExportableCalibration)
            Dim DownloadableLearnCalibration_Lenght As Integer = TmpDownloadableCalibration.Length()
            Dim UploadableLearnCalibration_Lenght As Integer = TmpUploadableCalibration.Length()
            Dim EditableLearnCalibration_Lenght As Integer = TmpEditableCalibration.Length()
            Dim ExportableLearnCalibration_Lenght As Integer = TmpExportableCalibration.Length()

            nr("UploadableLearnCalibrationCount") = UploadableLearnCalibration_Lenght
            nr("DownloadableLearnCalibrationCount") = DownloadableLearnCalibration_Lenght
            nr("EditableLearnCalibrationCount") = EditableLearnCalibration_Lenght
            nr("S19HEXExportableLearnCalibrationCount") = ExportableLearnCalibration_Lenght

            'cerca se ci sono mappe condivise
            nr("MapMerge") = False
            ' Merging is judged from the first main calibration only. A TogetherWith value on any
            ' later row does not set MapMerge.
            If CalRows.Length > 0 Then
                If CalneZa.StringModule.StringaNonNull(CalRows(0), "TogetherWith") <> "" Then
                    nr("MapMerge") = True
                End If
            End If

            '1705
            'conta i binari associati al device
            Dim BinariesRows(-1) As DataRow
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                ' Binaries are the MemoryMap rows whose CalibrationType is 0. No sort is needed
                ' because only their number and export fields are used.
                BinariesRows = ReadedSet.Tables("MemoryMap").Select("(CalibrationType=0)")
            End If
            nr("BinariesCount") = BinariesRows.Length()

            Dim contaSrecordExportable As Integer = 0
            For Each riga As DataRow In BinariesRows
                ' A binary counts as exportable by the same rule the helper uses for calibrations:
                ' all three SRecord columns must exist and be non-empty. CStr on a DBNull value
                ' throws into the Catch.
                If (riga.Table.Columns.Contains("SRecordStartAddress") And riga.Table.Columns.Contains("SRecordMaxSize") And riga.Table.Columns.Contains("SRecordFill")) Then
                    If CStr(riga("SRecordStartAddress")) <> "" And CStr(riga("SRecordMaxSize")) <> "" And CStr(riga("SRecordFill")) <> "" Then
                        contaSrecordExportable += 1
                    End If
                End If
            Next
            nr("S19HEXExportableBinaryCount") = contaSrecordExportable

            Dim Potentiometer As Boolean = False
            If ReadedSet.Tables.Contains("Channels") = True Then
                ' ASAP support is judged only by whether the ASAPName column exists, not by any
                ' values in it.
                nr("AsapEnable") = ReadedSet.Tables("Channels").Columns.Contains("ASAPName")
                For i As Integer = 1 To ReadedSet.Tables("Channels").Rows.Count
                    ' An odd Type marks the channel. For example, Type 3 gives 3 Mod 2 = 1 and
                    ' sets the flag, while Type 4 gives 0. A negative odd Type gives -1 and does
                    ' not count. The loop stops at the first match.
                    If CInt(ReadedSet.Tables("Channels").Rows(i - 1)("Type")) Mod 2 = 1 Then 'Canale di acquisizione potenziometrica
                        Potentiometer = True
                        Exit For
                    End If
                Next
            Else
                Potentiometer = False
            End If
            nr("PotentiometerEnable") = Potentiometer

            nr("NewKernelExtensions") = "" 'reperisce le estensioni dei kernel per vedere se il kernel è ufficialmente un "NEW" kernel!
            If ReadedSet.Tables.Contains("MemoryMap") = True Then
                For Each MM_Entry As DataRow In ReadedSet.Tables("MemoryMap").Select("ToDeviceVia=" & Str(RUN_CommType_Obsoleta.SerialECU_via_Kernel))
                    ' Each kernel row adds ";" followed by its ID, so IDs 7 and 9 give ";7;9". The
                    ' value has a leading separator, and it stays "" when no row matches.
                    nr("NewKernelExtensions") = CStr(nr("NewKernelExtensions")) & ";" & CStr(MM_Entry("ID"))
                Next
            End If

            ' AndAlso keeps Rows(0) from being read when ELFData is absent. The ELF name is used
            ' only when it is non-empty.
            If ReadedSet.Tables.Contains("ELFData") _
            AndAlso CStr(ReadedSet.Tables("ELFData").Rows(0)(EvmeLor.ElfEstNameIndevices)) <> "" Then
                ' The names are compared case-insensitively. Only when they differ is the
                ' uppercase ELF name stored and the description replaced, so a matching name keeps
                ' the TabCan description.
                If UCase(CStr(nr(EvmeLor.ElfEstNameIndevices))) <> UCase(CStr(ReadedSet.Tables("ELFData").Rows(0)(EvmeLor.ElfEstNameIndevices))) Then
                    nr(EvmeLor.ElfEstNameIndevices) = UCase(CStr(ReadedSet.Tables("ELFData").Rows(0)(EvmeLor.ElfEstNameIndevices)))
                    nr("Description") = CStr(ReadedSet.Tables("ELFData").Rows(0)("ELFIDStringValue")) 'aggiorna la descrizione della centralina con quella del file elf se l'ultima è disponibile, visto che il file ha più affidabilità/storia degli attributi XML
                End If
            End If

            If ReadedSet.Tables.Contains("Microchip") Then
                ' MC_LSBMSB must exist whenever Microchip exists. The force flag is optional and
                ' defaults to False.
                nr("MC_LSBMSB") = CBool(ReadedSet.Tables("Microchip").Rows(0)("MC_LSBMSB"))
                If ReadedSet.Tables("Microchip").Columns.Contains("MC_ForceTSAddressToMSBLSB") Then
                    nr("MC_ForceTSAddressToMSBLSB") = CBool(ReadedSet.Tables("Microchip").Rows(0)("MC_ForceTSAddressToMSBLSB"))
                Else
                    nr("MC_ForceTSAddressToMSBLSB") = False
                End If
            Else
                nr("MC_LSBMSB") = False
                nr("MC_ForceTSAddressToMSBLSB") = False
            End If
            'Nuove informazioni sulla validazione:
            If ReadedSet.Tables.Contains("ValidationResult") Then 'Risultato validazione indevices 
                ' Both validation flags are read from row 0 of ValidationResult and fall back to
                ' False when that table is missing.
                nr("FullyValidated") = CBool(ReadedSet.Tables("ValidationResult").Rows(0)("OverallValidationResult"))
            Else
                nr("FullyValidated") = False
            End If
            If ReadedSet.Tables.Contains("ValidationResult") Then 'Risultato validazione indevices
                nr("DescriptorsAreValidated") = CBool(ReadedSet.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult"))
            Else
                nr("DescriptorsAreValidated") = False
            End If
        Catch ex As Exception
            ' The debug print always runs. The error log entry, which names the device file found
            ' through DevIndex, is written only when the caller allows it. The exception is not
            ' rethrown, so the caller does not learn that the row is incomplete.
            CalneZa.CommonModuleAC.SuperDebugPrint("catch: " & ex.Message)
            If WriteLogAllowed Then CalneZa.EvneZa.InstantErrorLog("XML with incomplete information:" & GetDevice_PathAndCompleteName(DevIndex), True)
        End Try
        ' Clearing the local reference does not touch the row itself. It stays in CurrSet with
        ' every value written so far.
        nr = Nothing
    End Sub

    ''' <summary>
    ''' Sorts each input row into up to four sets at once: uploadable, downloadable, editable and
    ''' exportable. A row can land in several sets. Each ByRef array is grown by one with ReDim
    ''' Preserve for every row added, starting at index 0. An array that gets no rows comes back
    ''' exactly as the caller passed it, so callers pass empty arrays to get a Length of 0.
    ''' Categoria does not filter rows; it only gates the editable set.
    ''' </summary>
    Public Sub ricavaInsiemi_download_upload_editable_exportable(ByVal RigheCalibrazioni_in As DataRow(), ByVal Categoria As Integer, ByRef RigheCalibrazioniDownloadable_out As DataRow(), ByRef RigheCalibrazioniUploadable_out As DataRow(), ByRef RigheCalibrazioniEditable_out As DataRow(), ByRef RigheCalibrazioniExportable_out As DataRow())
        ' Singoli Insiemi...
        Dim nDownload As Integer = 0
        Dim nUpload As Integer = 0
        Dim nEdit As Integer = 0
        Dim nExport As Integer = 0
        ' This flag is reused for two separate column checks: the permanent-write address columns
        ' for ToDeviceVia 0, and later the SRecord columns.
        Dim bHadExportAdrInfo As Boolean

        For Each TabMem As DataRow In RigheCalibrazioni_in
            ' Aggiorna gli Insiemi...
            ' 1) Traffico COMM...
            '   - Canalizzazione COMM per il Download
            '   - Canalizzazione COMM per Upload
            Select Case CInt(TabMem("ToDeviceVia"))
                Case 1
                    nUpload = nUpload + 1
                    ReDim Preserve RigheCalibrazioniUploadable_out(0 To nUpload - 1)
                    RigheCalibrazioniUploadable_out(nUpload - 1) = TabMem
                Case 2
                    ' The check looks at the dataset that owns the row, not at the input array, so
                    ' every row from the same dataset gets the same answer.
                    If TabMem.Table.DataSet.Tables.Contains("PrgProgrammerHeader") Then
                        nUpload = nUpload + 1
                        ReDim Preserve RigheCalibrazioniUploadable_out(0 To nUpload - 1)
                        RigheCalibrazioniUploadable_out(nUpload - 1) = TabMem
                    End If
                Case 4
                    nUpload = nUpload + 1
                    ReDim Preserve RigheCalibrazioniUploadable_out(0 To nUpload - 1)
                    RigheCalibrazioniUploadable_out(nUpload - 1) = TabMem
                Case 0

                    ' When the table has the permanent-write start-address column, the
                    ' permanent-write columns are used. Otherwise the plain AMM columns are used.
                    ' This choice is made per table, not per row.
                    bHadExportAdrInfo = TabMem.Table.Columns.Contains("XA_AMMStartAddress_PermanentWrite")
                    If bHadExportAdrInfo Then
                        ' A start address plus either a stop address or a size is enough. For
                        ' example, start "1000", stop "" and size "40" qualifies, while an empty
                        ' start never does.
                        If CStr(TabMem("XA_AMMStartAddress_PermanentWrite")) <> "" And (CStr(TabMem("XA_AMMStopAddress_PermanentWrite")) <> "" Or CStr(TabMem("XAV_SizeValue_PermanentWrite")) <> "") Then
                            ' Insieme "upload/download/edit" delle calibrazioni
                            nUpload = nUpload + 1
                            ReDim Preserve RigheCalibrazioniUploadable_out(0 To nUpload - 1)
                            RigheCalibrazioniUploadable_out(nUpload - 1) = TabMem
                        End If
                    Else
                        If CStr(TabMem("XA_AMMStartAddress")) <> "" And (CStr(TabMem("XA_AMMStopAddress")) <> "" Or CStr(TabMem("XAV_SizeValue")) <> "") Then
                            ' Insieme "upload/download/edit" delle calibrazioni
                            nUpload = nUpload + 1
                            ReDim Preserve RigheCalibrazioniUploadable_out(0 To nUpload - 1)
                            RigheCalibrazioniUploadable_out(nUpload - 1) = TabMem
                        End If
                    End If
                Case 5
                    'Non va trattato!
            End Select

            ' Verificare eventuale flag di "leggibilita'" calibrazione dall'Elettronica
            Dim bReadableByApp As Boolean

            ' A row counts as readable unless a ReadableByApplication column exists and holds
            ' False.
            bReadableByApp = True
            If (TabMem.Table.Columns.Contains("ReadableByApplication")) Then
                bReadableByApp = CBool(TabMem("ReadableByApplication"))
            End If
            If bReadableByApp Then
                ' Insieme "upload/download/edit" delle calibrazioni
                If (CStr(TabMem("XA_AMMStartAddress")) <> "") And (CStr(TabMem("XA_AMMStopAddress")) <> "" Or CStr(TabMem("XAV_SizeValue")) <> "") Then

                    nDownload = nDownload + 1
                    ReDim Preserve RigheCalibrazioniDownloadable_out(0 To nDownload - 1)
                    RigheCalibrazioniDownloadable_out(nDownload - 1) = TabMem
                End If
            End If

            ' Verificare se quelle visibili, lo sono anche per la modifica
            If (CBool(TabMem("Editable"))) AndAlso (TabMem.Table.DataSet.Tables.Contains("CalibrationTypes")) AndAlso (TabMem.Table.DataSet.Tables("CalibrationTypes").Select("Category=" & Trim(Str(Categoria))).Length > 0) Then

                ' Insieme "upload/download/edit" delle calibrazioni
                nEdit = nEdit + 1
                ReDim Preserve RigheCalibrazioniEditable_out(0 To nEdit - 1)
                RigheCalibrazioniEditable_out(nEdit - 1) = TabMem
            End If

            ' Insieme SRECORD-HexBin per le calibrazioni da esportare su files Binari(S-Record) o Esadecimali(Hexadecimal): 
            '   "ExportableToHexOrBin" -> "S19HEXExportable"
            ' mette insieme a questa anche a verifica degli indirizzi e grandezze necessari per la riconversione in formato Hex o Binaro
            bHadExportAdrInfo = TabMem.Table.Columns.Contains("SRecordStartAddress") And TabMem.Table.Columns.Contains("SRecordMaxSize") And TabMem.Table.Columns.Contains("SRecordFill")
            If bHadExportAdrInfo Then
                If CStr(TabMem("SRecordStartAddress")) <> "" And CStr(TabMem("SRecordMaxSize")) <> "" And CStr(TabMem("SRecordFill")) <> "" Then
                    nExport = nExport + 1
                    ReDim Preserve RigheCalibrazioniExportable_out(0 To nExport - 1)
                    RigheCalibrazioniExportable_out(nExport - 1) = TabMem
                End If
            End If
        Next TabMem
    End Sub

    ''' <summary>
    ''' The disposed guard makes later calls skip both branches. The flag is set whether the call
    ''' comes from Dispose() or with disposing False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                ' DISPOSE MANAGED RESOURCES

            End If 'disposing

            ' DISPOSE UNMANAGED RESOURCES
        End If 'disposed
        ' This is set outside the guard, so it is set to True again on every call.
        disposed = True
    End Sub

    Public Sub New()
        ' ProjectPath is taken from the base directory when the object is built, and the
        ' constructor does not update it afterwards.
        ProjectPath = CalneZa.EvneZa.Directory_Base_ECT()

        _xmlHelper = New XMLClass
        ' The XML helper and the dataset dictionary are created here, so they exist before any
        ' instance method that reads device files can run.
        _datasetDictionary = New CalneZa.DatasetDictionary(10)
    End Sub

    ''' <summary>
    ''' Calls Dispose(True) for the managed cleanup path, then GC.SuppressFinalize so the garbage
    ''' collector does not queue this instance for finalization.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
End Class
