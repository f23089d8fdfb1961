' Holds the integer result codes, a few shared flags and the routines behind a scripted
' device-programming job. RunAssignments is the main path. It can first substitute dictionary
' values into the job XML. It then reads the Assignments rows into local settings and validates
' them. If an auxiliary file is given, it builds a temporary calibration file. Finally it either
' saves an output file or calls ProgramDevice, which forwards to OmniProgram.
' ClassifyCalibrationFile maps calibration extensions to types for that path, and TryReadMemoryMap
' picks an S-record address range from a device's MemoryMap table. SelectDeviceRow,
' SelectRowByValue and ClearSettings act on the grids and settings for the configured target.
Imports CalneZa
Imports CalneZa.StringModule
Imports CalneZa.CommonModuleAC
Imports CalneZa.MessageModule
Imports CalneZa.EvneZa
Imports TalvaLor
Imports TalvaLor.DeviceProperties
Imports TalvaLor.Programming
Imports PriteVia

Namespace DeviceProgramming
''' <summary>
''' The result codes below are Public fields, not Const, so they can be reassigned at run time.
''' RunAssignments returns them directly, and only its final err test treats 0 as success.
''' </summary>
Module ProgrammingConstants

    ''' <summary>
    ''' RunAssignments returns Success when err ends as 0, so callers can test a zero result.
    ''' </summary>
    Public Success As Integer = 0

    ''' <summary>
    ''' ReadXmlFailed is returned when the job file cannot be loaded as XML. AssignmentsTableMissing
    ''' is returned when it loads but has no Assignments table.
    ''' </summary>
    Public ReadXmlFailed As Integer = 10001
    Public AssignmentsTableMissing As Integer = 10002

    ''' <summary>
    ''' Returned when an output file is requested, or a file with an extension outside the local
    ''' list is named, and the file given by setTargetDeviceName does not exist.
    ''' </summary>
    Public TargetDeviceMissing As Integer = 10004
    Public ParameterFormatInvalid As Integer = 10005

    ''' <summary>
    ''' Codes 10010 to 10018 each come from one validation check in RunAssignments on the setFile,
    ''' setCalibrationFile, setCalibrationType or setEfinetExchangeFilesFlag rows, or from the
    ''' calibration step.
    ''' </summary>
    Public MissingFileNames As Integer = 10010
    Public InvalidFileEntry As Integer = 10011
    Public InvalidCalibrationFileName As Integer = 10012
    Public InvalidSetFileParameters As Integer = 10014
    Public InvalidCalibrationFileParameters As Integer = 10015
    Public InvalidCalibrationType As Integer = 10016
    Public InvalidExchangeFilesFlag As Integer = 10017
    ''' <summary>
    ''' Set when an auxiliary file was given but no calibration was produced. That covers an
    ''' unrecognised extension, a device file that could not be read, or a creation call that
    ''' returned False.
    ''' </summary>
    Public CalibrationFileNotCreated As Integer = 10018

    ''' <summary>
    ''' Returned when an entry of setEnvironmentVariables does not split into exactly two parts on
    ''' "=". For example "A=1=2" gives three parts, and an empty entry gives one.
    ''' </summary>
    Public InvalidKeyValueParameters As Integer = 10021

    Public ProcessingFailed As Integer = 10031
    Public ConfigurationError As Integer = 10032
    Public OperationAborted As Integer = 10033
    ''' <summary>
    ''' Returned when any exception occurs while the dictionary file is read or the job file is
    ''' rewritten, before the job is parsed.
    ''' </summary>
    Public ConfigReadFailed As Integer = 10100

    ''' <summary>
    ''' Starting value of err in RunAssignments; it stays unless a save succeeds or ProgramDevice
    ''' returns something else.
    ''' </summary>
    Public GenericFailure As Integer = 10200


    Public SharedDataSet As DataSet
    Public SessionTag As String

    ''' <summary>
    ''' RunAssignments copies the current value of this flag into the calibration object before
    ''' creating a calibration file.
    ''' </summary>
    Public DeviceIsEncrypted As Boolean


    Public IsEnabledOptionOne As Boolean
    Public IsEnabledOptionTwo As Boolean
    Public IsEnabledOptionThree As Boolean
    Public IsEnabledOptionFour As Boolean

    ''' <summary>
    ''' One candidate S-record range offered by TryReadMemoryMap. RecordId is the 1-based position
    ''' of the MemoryMap row among the matched rows, and EndAddress is inclusive. FillByte is kept
    ''' as text and converted only for the chosen candidate. SourceDescription is a localised label
    ''' telling whether the size came from the table or from the caller.
    ''' </summary>
    Public Structure SRecordRange
        Dim RecordId As Integer
        Dim StartAddress As ULong
        Dim EndAddress As ULong
        Dim FillByte As String
        Dim SourceDescription As String
    End Structure

    ''' <summary>
    ''' Selects the grid row for the configured target. It walks top-level rows in order and
    ''' compares each row's device ID with the target index. The walk stops at the first row whose
    ''' ID is larger, because that ID means the target can only be a child of the previous row. A
    ''' row matches when its ID equals the target and its file name equals the boot file path,
    ''' ignoring case. If no row matches, a fallback looks under the last row.
    ''' </summary>
    Public Sub SelectDeviceRow(ByRef Grid As AdvancedDataGridView.TreeGridView, ByVal TargetName As String, ByVal TargetKey As String)
        ' An empty grid leaves the selection untouched.
        If ApplicationContext.ConfigLocations.CountRows(Grid) <> 0 Then
            Dim TargetIndex As Integer = ApplicationContext.ConfigLocations.IfTargetIsSelected_getTarget_Index(TargetName, TargetKey)
            Dim BootFilePath As String = ApplicationContext.ConfigLocations.IfTargetIsSelected_getBoot_File_Full_Path(TargetName, TargetKey)
            Dim Found As Boolean
            ' With a negative index the ID search is skipped, and the fallback below also does
            ' nothing because it requires TargetIndex >= 0.
            If TargetIndex >= 0 Then
                '**************************************************
                'First update: search by device index and by support file pathname
                '**************************************************
                For k As Integer = 1 To 2
                    For i As Integer = 0 To Grid.Rows.Count - 1


                        ' DeviceIndexColumn holds a row position in the Devices table, not an ID.
                        ' The ID is read from that row; for example, cell value 3 means the ID of
                        ' Devices row 3.
                        Dim Riga_Devindex As Integer = CInt(Grid.Rows(i).Cells("DeviceIndexColumn").Value)
                        Dim Riga_DeviceID As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(Riga_Devindex).Item("ID"))
                        Dim RigaFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(Grid, i)

                        ' Example: top-level IDs 5 then 7 and target 6. At the row with 7, the
                        ' node of the row with 5 is searched for a child with ID 6 and expanded if
                        ' found. The loop then exits without Found, so the fallback still runs.
                        If Riga_DeviceID > TargetIndex Then
                            If i > 0 Then
                                Dim Nodo As AdvancedDataGridView.TreeGridNode = Grid.GetNodeForRow(Grid.Rows(i - 1))
                                For Each tn As AdvancedDataGridView.TreeGridNode In Nodo.Nodes
                                    Dim RigaSottoNodoDevIndex As Integer = CInt(tn.Cells(Grid.Columns("DeviceIndexColumn").Index).Value)
                                    Dim DeviceIDSottoNodo As Integer = CInt(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(RigaSottoNodoDevIndex).Item("ID"))
                                    If DeviceIDSottoNodo = TargetIndex Then
                                        Nodo.Expand()
                                        Exit For
                                    End If
                                Next
                            End If
                            Exit For
                        ElseIf Riga_DeviceID = TargetIndex AndAlso IO.Path.GetFileName(RigaFullPath).ToUpper = BootFilePath.ToUpper Then

                            Grid.Rows(i).Selected = True
                            If Grid.Rows.Item(i).Visible = True Then
                                Try
                                    ' Any exception from scrolling is discarded, so selection and
                                    ' the current cell are still set.
                                    Grid.FirstDisplayedScrollingRowIndex = i
                                Catch
                                End Try

                                ' The current cell is placed in the first displayed column, so the
                                ' grid does not scroll sideways.
                                Grid.CurrentCell = Grid.Rows(i).Cells(Grid.FirstDisplayedScrollingColumnIndex)
                            End If

                            Found = True
                            Exit For
                        End If
                    Next
                    ' Found ends the outer two-pass loop as soon as a row has been selected.
                    If Found Then Exit For
                Next
            End If

            If Not Found Then
                ' The fallback also requires the target index to be a valid row position in the
                ' Devices table.
                If Grid.Rows.Count > 0 AndAlso (TargetIndex >= 0 And TargetIndex < StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows.Count) Then
                    Dim LastRow As Integer = Grid.Rows.Count - 1
                    Dim RigaDeviceIndex As Integer = CInt(Grid.Rows(LastRow).Cells("DeviceIndexColumn").Value)
                    ' The last row's node is expanded only when its device has a non-empty
                    ' ELFName. Expansion happens before the For bound is evaluated, so the
                    ' children that now follow LastRow are included in the scan.
                    If CStr(StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(RigaDeviceIndex).Item("ELFName")) <> "" Then
                        Dim Nodo As AdvancedDataGridView.TreeGridNode = Grid.GetNodeForRow(Grid.Rows(LastRow))
                        Nodo.Expand()
                        For i As Integer = LastRow To Grid.Rows.Count - 1
                            Dim Riga_Devindex As Integer = CInt(Grid.Rows(i).Cells("DeviceIndexColumn").Value)
                            Dim RigaFullPath As String = StartupModule.SharedData.GetDeviceFileFullPathWithMultiDeviceIDIFRequired(Grid, i)
                            ' Unlike the first pass, this compares whole paths exactly and
                            ' case-sensitively.
                            If BootFilePath = RigaFullPath Then
                                Grid.Rows(i).Selected = True
                                If Grid.Rows.Item(i).Visible = True Then
                                    Try
                                        Grid.FirstDisplayedScrollingRowIndex = i
                                    Catch ex As Exception
                                    End Try
                                    Grid.CurrentCell = Grid.Rows(i).Cells(Grid.FirstDisplayedScrollingColumnIndex)
                                End If
                                Found = True
                                Exit For
                            End If
                        Next
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Variant for a plain DataGridView. The boot file name without its extension is turned into a
    ''' device key, and the first row whose ValueColumn equals it, ignoring case, is selected and
    ''' scrolled into view. TargetIndex only decides whether any search happens.
    ''' </summary>
    Public Sub SelectRowByValue(ByRef Grid As DataGridView, ByVal TargetName As String, ByVal TargetKey As String)

        Dim TargetIndex As Integer = ApplicationContext.ConfigLocations.IfTargetIsSelected_getTarget_Index(TargetName, TargetKey)
        Dim Found As Boolean
        Dim DeviceKey As String = IO.Path.GetFileNameWithoutExtension(ApplicationContext.ConfigLocations.IfTargetIsSelected_getBoot_File_Full_Path(TargetName, TargetKey))
        ' Normalises the bare file name into the key form stored in ValueColumn before comparing.
        DeviceKey = StartupModule.SharedData.GetDevice_DeviceKeyWITHMultipleIDFromUnknown(DeviceKey)
        If TargetIndex >= 0 Then
            '**************************************************
            'First update: search by device index and by support file pathname
            '**************************************************
            For k As Integer = 1 To 2
                For i As Integer = 0 To Grid.Rows.Count - 1
                    Dim Riga_Devindex As Integer = CInt(Grid.Rows(i).Cells("DeviceIndexColumn").Value)
                    If CStr(Grid.Rows(i).Cells("ValueColumn").Value).ToUpper = DeviceKey.ToUpper Then
                        Grid.Rows(i).Selected = True
                        If Grid.Rows.Item(i).Visible = True Then
                            Try
                                ' Scrolling failures are swallowed so the row still becomes
                                ' selected and current.
                                Grid.FirstDisplayedScrollingRowIndex = i
                            Catch ex As Exception
                            End Try

                            Grid.CurrentCell = Grid.Rows(i).Cells(Grid.FirstDisplayedScrollingColumnIndex)
                        End If
                        Found = True
                        Exit For
                    End If

                Next
                ' Stops the outer loop once a match was selected.
                If Found Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes six stored settings for the device under the given master name. For Device_ID "X"
    ''' the keys are X0, X0Name, X1, X1Name, X and XName.
    ''' </summary>
    Public Sub ClearSettings(ByVal MasterDeviceName As String, ByVal Device_ID As String)
        Dim i As Byte
        For i = 0 To 1
            ' Str puts a leading space before non-negative numbers (Str(0) is " 0"), so Trim is
            ' needed to build "X0" rather than "X 0".
            StartupModule.SharedData.Cancella_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, MasterDeviceName, Device_ID & Trim(Str(i)), False)
            StartupModule.SharedData.Cancella_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, MasterDeviceName, Device_ID & Trim(Str(i)) & "Name", False)
        Next
        StartupModule.SharedData.Cancella_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, MasterDeviceName, Device_ID, False)
        StartupModule.SharedData.Cancella_Settaggi(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.UserFileName, MasterDeviceName, Device_ID & "Name", False)
    End Sub

    ''' <summary>
    ''' Runs one programming job described by XML. The order is: substitute dictionary values, parse
    ''' Assignments (a later row of the same type overrides an earlier one), validate, update the
    ''' connection, collect instructions, create any calibration, then save an output file or
    ''' program the device. ExchangeFiles starts True and becomes False only through a flag of 0.
    ''' Message is appended to, not cleared.
    ''' </summary>
    Public Function RunAssignments(ByVal OwnerForm As Form, ByRef Message As String, ByRef ExchangeFiles As Boolean) As Integer
        Dim SkipEfinetExchange As Boolean = False

        ExchangeFiles = True

        Dim Target_RecFile As String = ""
        Dim Target_RecPath As String = ""
        Dim Target_RecCheckSumPattern As UInt32 = 0
        Dim Target_RecName As String = ""
        Dim Target_RecCheckSumOffset As Byte = 0
        Dim Aux_RecFile As String = ""

        Dim Requested_Calibration_Type As Integer = 0
        Dim Requested_Calibration_Descriptor As String = ""
        Dim Requested_Output_File As String = ""
        ' -1 marks that no setCalibrationFile row was seen; such a row first resets it to 0.
        Dim Requested_Target_CF As Integer = -1
        Dim Requested_Device_Name As String = ""
        Dim Requested_Aux_Device_Name As String = ""


        Dim HexProgLines() As Instruction = {}
        Dim VariableList() As KeyValue = {}
        Dim VariableListFromCalFile() As KeyValue = {}
        ' Passed to ProgramDevice as the device serial; stays "0" unless setTargetDeviceSN is
        ' present.
        Dim Requested_ECT_Command_CheckSum As String = "0"
        ' 1 is the default master; only setMasterID "efinet" switches it to 20, which enables the
        ' connection update below.
        Dim Requested_Master_ID As Integer = 1
        Dim Requested_Master_IPAddress As String = ""

        ' When the dictionary file at ServerAddress exists, every Dictionary Name found in the job
        ' file text is replaced by its Value. The job file on disk is rewritten before it is
        ' parsed. Replacements run in row order, so a value containing a later Name is replaced
        ' again.
        If IO.File.Exists(StartupModule.ServerAddress) Then
            Try
                Dim FileMacroSincrona As String = IO.File.ReadAllText(StartupModule.DeviceIdentifier)
                Dim ds As New DataSet
                ds.ReadXml(StartupModule.ServerAddress, XmlReadMode.ReadSchema)
                If ds.Tables.Contains("Dictionary") Then
                    ' Both columns are needed; otherwise the job file is left as it was and no
                    ' master IP address is taken.
                    If ds.Tables("Dictionary").Columns.Contains("Name") And ds.Tables("Dictionary").Columns.Contains("Value") Then
                        For Each dr As DataRow In ds.Tables("Dictionary").Rows
                            Dim vName As String = CStr(dr.Item("Name"))
                            Dim vval As String = CStr(dr.Item("Value"))
                            FileMacroSincrona = FileMacroSincrona.Replace(vName, vval)
                            ' The row named [VAR_IPADDR] also supplies the master IP address
                            ' compared further down.
                            If vName = "[VAR_IPADDR]" Then Requested_Master_IPAddress = vval
                        Next
                        IO.File.WriteAllText(StartupModule.DeviceIdentifier, FileMacroSincrona)
                    End If
                End If
            Catch ex As Exception
                SuperDebugPrint(ex.Message)
                Return ConfigReadFailed
            End Try
        End If

        Dim ListOfElements As New DataSet
        Try
            ' ReadXml infers the tables from the element names, so Assignments and Instructions
            ' exist only if the file has those elements.
            ListOfElements.ReadXml(StartupModule.DeviceIdentifier)
            If Not ListOfElements.Tables.Contains("Assignments") Then Return AssignmentsTableMissing
        Catch ex As Exception
            SuperDebugPrint(ex.Message)
            Return ReadXmlFailed
        End Try
        Dim XMLParameters() As String = {}
        For i As Integer = 0 To ListOfElements.Tables("Assignments").Rows.Count - 1

            Dim dr As DataRow = ListOfElements.Tables("Assignments").Rows(i)
            ' Split of an empty string returns one empty element, so XMLParameters(0) exists for
            ' every row type that reads it.
            XMLParameters = Split(StringaNonNull(dr, "Parameters"), ",")
            ' Type names are compared case-sensitively, and rows with any other Type are ignored.
            Select Case CStr(dr.Item("Type"))
                ' Up to five comma fields in order: file, path, checksum pattern, name and
                ' checksum offset. For example "fw.s19" sets only the file. A sixth field returns
                ' InvalidSetFileParameters, as does any failed conversion, such as an offset above
                ' 255 for CByte.
                Case "setFile"
                    Dim TargetRecFileString As String = StringaNonNull(dr, "Parameters").Trim
                    If TargetRecFileString = "" Then Exit Select
                    Dim TargetRecFileParameters() As String = Split(TargetRecFileString, ",")
                    If TargetRecFileParameters.Length > 0 Then
                        Dim TargetRecFileKeyValueList(UBound(TargetRecFileParameters)) As KeyValue
                        ' All five values are reset for each setFile row, so only the last such
                        ' row counts.
                        Target_RecFile = ""
                        Target_RecPath = ""
                        Target_RecCheckSumPattern = 0
                        Target_RecName = ""
                        Target_RecCheckSumOffset = 0
                        Try
                            For j As Integer = 0 To UBound(TargetRecFileParameters)
                                Select Case j
                                    Case 0
                                        Target_RecFile = Trim(TargetRecFileParameters(0))
                                    Case 1
                                        Target_RecPath = Trim(TargetRecFileParameters(1))
                                    Case 2
                                        Target_RecCheckSumPattern = CUInt(TargetRecFileParameters(2))
                                    Case 3
                                        Target_RecName = Trim(TargetRecFileParameters(3))
                                    Case 4
                                        Target_RecCheckSumOffset = CByte(TargetRecFileParameters(4))
                                    Case Else
                                        Return InvalidSetFileParameters
                                End Select
                            Next
                        Catch ex As Exception
                            SuperDebugPrint(ex.Message)
                            Return InvalidSetFileParameters
                        End Try

                        ' File and name are alternatives. Without a name, a path is refused and a
                        ' given file must exist. With a name, the file field must be empty.
                        If Target_RecName = "" Then
                            If Target_RecPath <> "" Then Return InvalidSetFileParameters
                            If Target_RecFile <> "" And Not IO.File.Exists(Target_RecFile) Then Return InvalidFileEntry
                        Else
                            If Target_RecFile <> "" Then Return InvalidFileEntry
                        End If

                    End If

                ' First field is the auxiliary file, second a 1-based function index stored
                ' 0-based. "cal.tab,2" gives index 1, "cal.tab,0" gives -1 and fails, and a third
                ' field fails.
                Case "setCalibrationFile"
                    Requested_Target_CF = 0
                    Dim CalibrationFileString As String = StringaNonNull(dr, "Parameters").Trim
                    If CalibrationFileString <> "" Then
                        Dim setCalibrationFileParameters() As String = Split(CalibrationFileString, ",")
                        If setCalibrationFileParameters.Length > 0 Then
                            Dim setCalibrationFileKeyValueList(UBound(setCalibrationFileParameters)) As KeyValue
                            Try
                                For j As Integer = 0 To UBound(setCalibrationFileParameters)
                                    Select Case j
                                        Case 0
                                            Aux_RecFile = Trim(setCalibrationFileParameters(0))
                                        Case 1 'Insert Function indx(array index starts at 0 not 1)
                                            Requested_Target_CF = CInt(setCalibrationFileParameters(1)) - 1
                                        Case Else
                                            Return InvalidCalibrationFileParameters
                                    End Select
                                    ' Checked after each field; after the first field the index is
                                    ' still 0, so a single-field row passes.
                                    If Requested_Target_CF < 0 Then Return InvalidCalibrationFileParameters
                                Next
                            Catch ex As Exception
                                SuperDebugPrint(ex.Message)
                                Return InvalidCalibrationFileParameters
                            End Try

                        End If
                    End If
                    ' Runs even for an empty row, so it checks whatever auxiliary file an earlier
                    ' row set.
                    If Aux_RecFile <> "" And Not IO.File.Exists(Aux_RecFile) Then Return InvalidCalibrationFileName

                Case "setCalibrationDescriptor"
                    Requested_Calibration_Descriptor = StringaNonNull(dr, "Parameters").Trim

                Case "setTargetDeviceName"
                    ' Later tested with File.Exists, so this value is a file path to the device
                    ' description.
                    Requested_Device_Name = Trim(XMLParameters(0))

                Case "setAuxiliaryDeviceName"
                    Requested_Aux_Device_Name = Trim(XMLParameters(0))

                Case "setMasterID"
                    ' Any value other than "efinet", in any case, leaves the master ID unchanged.
                    Select Case LCase(XMLParameters(0))
                        Case "efinet"
                            Requested_Master_ID = 20
                    End Select

                Case "setTargetDeviceSN"
                    Requested_ECT_Command_CheckSum = Trim(XMLParameters(0))

                ' Comma-separated Key=Value pairs, trimmed. "A=1, B=2" gives two entries, A/1 and
                ' B/2. Each such row replaces the whole list, and a trailing comma leaves an empty
                ' entry that fails.
                Case "setEnvironmentVariables"
                    Dim Env_Variable As String = StringaNonNull(dr, "Parameters").Trim
                    If Env_Variable = "" Then Exit Select
                    Dim Env_Variables() As String = Split(Env_Variable, ",")

                    If Env_Variables.Length > 0 Then
                        ReDim VariableList(UBound(Env_Variables))

                        For j As Integer = 0 To UBound(Env_Variables)
                            Dim SingleVariable() As String = Split(Env_Variables(j), "=")
                            If SingleVariable.Length = 2 Then
                                VariableList(j).Key = SingleVariable(0).Trim
                                VariableList(j).Value = SingleVariable(1).Trim
                            Else
                                Return InvalidKeyValueParameters
                            End If
                        Next
                    End If

                ' The Type must be spelled exactly "setOutpuFileName". A .HDR extension sets
                ' CrpOutputEnabled to 1 and .CPT sets it to 0. Any other extension leaves the
                ' StartupModule value from earlier work unchanged.
                Case "setOutpuFileName"
                    Requested_Output_File = StringaNonNull(dr, "Parameters").Trim
                    Select Case IO.Path.GetExtension(Requested_Output_File).ToUpper
                        Case ".HDR"
                            StartupModule.CrpOutputEnabled = 1
                        Case ".CPT"
                            StartupModule.CrpOutputEnabled = 0
                    End Select

                Case "setCalibrationType"
                    ' Accepts only 1, 2 or 3. Without this row the type stays 0 and may be filled
                    ' in later from the auxiliary file's extension.
                    If Integer.TryParse(StringaNonNull(dr, "Parameters").Trim, Requested_Calibration_Type) = False Then
                        Message = "Invalid calibration type - Should be 1, 2 or 3"
                        Return InvalidCalibrationType
                    Else
                        If Requested_Calibration_Type < 1 Or Requested_Calibration_Type > 3 Then
                            Message = "Invalid calibration type - Should be 1, 2 or 3"
                            Return InvalidCalibrationType
                        End If
                    End If

                ' The flag must parse as 0 or 1. A 0 clears ExchangeFiles and sets
                ' SkipEfinetExchange, which is passed to calibration creation. A later row with 1
                ' sets ExchangeFiles again but does not clear SkipEfinetExchange.
                Case "setEfinetExchangeFilesFlag"

                    Dim strEfinetExchangeFilesFlag As String = StringaNonNull(dr, "Parameters").Trim
                    Dim EfinetExchangeFilesFlag As Integer = 1
                    If Integer.TryParse(strEfinetExchangeFilesFlag, EfinetExchangeFilesFlag) = False Then
                        Message = "Invalid efinet exchange files flag - Should be and integer number"
                        Return InvalidExchangeFilesFlag
                    Else
                        If EfinetExchangeFilesFlag <> 0 And EfinetExchangeFilesFlag <> 1 Then
                            Message = "Invalid efinet exchange files flag - Should be and 0 or 1"
                            Return InvalidExchangeFilesFlag
                        End If

                    End If
                    ExchangeFiles = If(EfinetExchangeFilesFlag = 1, True, False)
                    If Not ExchangeFiles Then SkipEfinetExchange = True
            End Select
        Next

        ' Extensions in this list do not count as created on the remote device; any other
        ' non-empty extension does.
        Dim FalseCheckList As New List(Of String) From {".HDR", ".CPT", ".HDP", ".CRP"}

        Dim RequestedTargetCFIsCreatedOnRemoteDevice As Boolean
        If Target_RecFile = "" Then
            RequestedTargetCFIsCreatedOnRemoteDevice = False
        Else
            Dim RequestedTargetCFExtensionUpperCase As String = IO.Path.GetExtension(Target_RecFile).ToUpper
            RequestedTargetCFIsCreatedOnRemoteDevice = Not FalseCheckList.Contains(RequestedTargetCFExtensionUpperCase)
        End If

        Dim RequestedAuxCFIsCreatedOnRemoteDevice As Boolean
        If Aux_RecFile = "" Then
            RequestedAuxCFIsCreatedOnRemoteDevice = False
        Else
            Dim RequestedAuxCFExtensionUpperCase As String = IO.Path.GetExtension(Aux_RecFile).ToUpper
            RequestedAuxCFIsCreatedOnRemoteDevice = Not FalseCheckList.Contains(RequestedAuxCFExtensionUpperCase)
        End If
        ' The device description file is required when an output file is requested or when either
        ' file counts as remote. For example, a target "fw.s19" requires it, while "out.hdr" alone
        ' does not.
        If Not Requested_Output_File = "" Or _
            RequestedTargetCFIsCreatedOnRemoteDevice Or _
            RequestedAuxCFIsCreatedOnRemoteDevice Then
            If Not IO.File.Exists(Requested_Device_Name) Then
                Message = "Target device is missing"
                Return TargetDeviceMissing
            End If
        End If
        ' At least one of setFile's file or name, or setCalibrationFile's file, must be given.
        If Target_RecFile = "" And Aux_RecFile = "" And Target_RecName = "" Then
            Message = "Missing file names. File fields (setFile, setCalibrationFile) are empty"
            Return MissingFileNames
        End If

        ' The connection is reconfigured only for the efinet master, and only when the dictionary
        ' IP differs from the current address; initialisation must come before the import.
        If Requested_Master_ID = 20 Then
            If Requested_Master_IPAddress <> "" AndAlso Requested_Master_IPAddress <> ConnectionServices.ConnectionManager.CurrentAddress Then
                ConnectionServices.ConnectionManager.Initialize_EFineNetConnectionParameters_FromSharedMacro()
                ConnectionServices.ConnectionManager.Import_EFineNetConnectionParameters_FromSharedMacro(Requested_Master_IPAddress, True)
            End If
        End If

        ' Only write, pause and readInLoop instructions are kept, sorted by their Index column.
        ' Each becomes an Instruction with its name, its comma-split parameters and its Stage.
        If ListOfElements.Tables.Contains("Instructions") AndAlso ListOfElements.Tables("Instructions").Rows.Count > 0 Then
            Dim Instructions_to_Execute() As DataRow
            'READ FROM SELECTED TABLE IN ASC ORDER ALL INSTRUCTIONS HAVING THE SPECIFIED NAME AND STORES THEM IN THE SPECIFIED ARRAY

            Instructions_to_Execute = ListOfElements.Tables("Instructions").Select("Name = 'write' or Name = 'pause' or Name = 'readInLoop'", "Index")

            ' With no matching rows the array is redimensioned to -1, which leaves it empty.
            ReDim HexProgLines(Instructions_to_Execute.Length - 1)
            For i As Integer = 0 To Instructions_to_Execute.Length - 1
                Dim CommandName As String = CStr(Instructions_to_Execute(i).Item("Name"))
                Select Case CommandName
                    Case "write", "pause", "readInLoop"
                        'READ INSTRUCTION NAME, PARAMETERS AND STAGE; STORES INTO ARRAYS
                        HexProgLines(i).CommandID = CStr(Instructions_to_Execute(i).Item("Name"))
                        XMLParameters = Split(CStr(Instructions_to_Execute(i).Item("Parameters")), ",")
                        ReDim HexProgLines(i).Parameters(XMLParameters.Length - 1)
                        HexProgLines(i).Parameters = XMLParameters
                        HexProgLines(i).Stage = CStr(Instructions_to_Execute(i).Item("Stage"))
                End Select
            Next
        End If
        ' On the normal path Message collects the target and auxiliary file names joined by "; ",
        ' after any text the caller passed in.
        If Target_RecFile <> "" Then Message &= Target_RecFile
        If Aux_RecFile <> "" Then
            If Message <> "" Then Message &= "; "
            Message &= Aux_RecFile
        End If

        ' Debug markers gp0 and gp1 bracket the creation and programming phase.
        SendDebugMessage(5, "Mem gp0")

        ' A production file counts only when it was written: both saves below clear the failure.
        Dim err As Integer = GenericFailure
        Dim calseed As String = ""
        Dim CalibrationCreated As Boolean = False

        ' The calibration is written to a random file in the temp folder, whose path is then
        ' passed to the save or programming step.
        If Aux_RecFile.Trim <> "" Then
            '*******************************************************
            'Creation of calibration file
            '*******************************************************
            calseed = IO.Path.Combine(IO.Path.GetTempPath, IO.Path.GetRandomFileName)
            Dim bcreate_file As Boolean
            ' The extension is read from the upper-cased name. .BIN and S-record files always
            ' create a calibration, and S-record files default the type to 1 when no type was set.
            ' Other extensions go through ClassifyCalibrationFile, and an unknown one leads to
            ' CalibrationFileNotCreated.
            Select Case IO.Path.GetExtension(Aux_RecFile.ToUpper)
                Case ".BIN"
                    bcreate_file = True
                Case ".S19", ".S28", ".S37"
                    bcreate_file = True
                    If Requested_Calibration_Type = 0 Then
                        Requested_Calibration_Type = 1
                    End If
                Case Else
                    ClassifyCalibrationFile(Aux_RecFile, bcreate_file, Requested_Calibration_Type)

            End Select

            If bcreate_file Then ' = Create calibration file
                Dim Calibration_Table_DB As New DataSet
                Dim IsEncrypted As Boolean
                Dim isencoded As Boolean

                ' If the device description cannot be read, CalibrationCreated stays False.
                If StartupModule.SharedData.MyReadXML_general(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, _
                                      Calibration_Table_DB, _
                                      Requested_Device_Name, isencoded, IsEncrypted) Then

                    Dim MasterDeviceNameStringResult As String = ""
                    Dim IsLinux As Boolean
                    ' Supplies the master device name that the calibration object records as its
                    ' device name.
                    Get_MainDevice_Properties_ByDeviceName(StartupModule.SharedData, StartupModule.ServerNodes(0).ECTCommObj, ApplicationContext.ConfigLocations.DevicesRootPath, False, IsLinux, False, False, Calibration_Table_DB, IsEncrypted, Requested_Device_Name, MasterDeviceNameStringResult)

                    Dim CalibrationObj As New Calibration(StartupModule.DefaultLanguageId, _
                                               StartupModule.ServerNodes(0).ECTCommObj, _
                                               StartupModule.IsUpdateAvailable, StartupModule.SharedData, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ApplicationContext.ConfigLocations.DevicesRootPath)

                    CalibrationObj.Requested_Calibration_Type_assignment = Requested_Calibration_Type

                    CalibrationObj.BasicCalibrationInfo.Devicename = MasterDeviceNameStringResult
                    CalibrationObj.BasicCalibrationInfo.TabelType = 0
                    CalibrationObj.BasicCalibrationInfo.CurrentDeviceIsEncrypted = DeviceIsEncrypted

                    ' Writes the calibration into calseed and reports whether it succeeded; the
                    ' skip flag from setEfinetExchangeFilesFlag is passed first.
                    CalibrationCreated = CalibrationObj.CreaFileBinarioCheContieneIDatiDellaCalibrazione(SkipEfinetExchange, _
                                        Nothing, _
                                        JalriRia.MainFormController._isDeviceMode, Requested_Device_Name, _
                                        Calibration_Table_DB, _
                                        IsEncrypted, _
                                        Requested_Target_CF, _
                                        Aux_RecFile, _
                                        Requested_Calibration_Descriptor, _
                                        calseed, _
                                        StartupModule.KeyField, _
                                        0)

                    ' The calibration object is closed before the dataset it was built from is
                    ' disposed.
                    CalibrationObj.Close()

                    Calibration_Table_DB.Dispose()
                End If

            End If
        Else
            ' Without an auxiliary file nothing is created and calseed stays empty, which later
            ' selects the firmware save instead of the map save.
            calseed = ""
            CalibrationCreated = True
        End If

        If CalibrationCreated Then
            '***********************************************************************
            'Calibration file creation successfully ended.
            '***********************************************************************

            If Not Requested_Output_File = "" Then
                ' If the device description cannot be read here, neither save runs and err stays
                ' GenericFailure.
                Dim Data_Table_DB As New DataSet
                Dim IsEncrypted As Boolean
                Dim IsEncoded As Boolean
                If StartupModule.SharedData.MyReadXML_general(StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, _
                                      Data_Table_DB, _
                                      Requested_Device_Name, IsEncoded, IsEncrypted) Then

                    Dim MasterDeviceNameStringResult As String = ""
                    Dim IsLinux As Boolean
                    Get_MainDevice_Properties_ByDeviceName(StartupModule.SharedData, StartupModule.ServerNodes(0).ECTCommObj, ApplicationContext.ConfigLocations.DevicesRootPath, False, IsLinux, False, False, Data_Table_DB, IsEncrypted, Requested_Device_Name, MasterDeviceNameStringResult)

                    ' A calibration file selects the map save with the calibration settings;
                    ' otherwise the target file is saved as firmware.
                    If calseed <> "" Then
                        Dim ListOfFileToPrg As New List(Of String)
                        Dim MapFlag As Boolean
                        If ApplicationContext.ConfigLocations.ProgramManager.Gestione_frmTrasTable_SAVE_MAP_NK(AppForms.AppContext.MainFormContainer.frmMDI, False, 0, Data_Table_DB, IsEncrypted, Requested_Device_Name, calseed, Requested_Calibration_Type, Requested_Target_CF, Requested_Output_File, MapFlag, ListOfFileToPrg, CInt(StartupModule.CrpOutputEnabled), True) Then
                            err = 0
                        End If
                    Else
                        Dim FirmwareFlag As Boolean
                        Dim NewOtherList As New List(Of String)

                        If ApplicationContext.ConfigLocations.ProgramManager.Gestione_frmTrasTable_SAVE_FIRMWARE_NK(AppForms.AppContext.MainFormContainer.frmMDI, False, 0, Data_Table_DB, IsEncrypted, Requested_Device_Name, Target_RecFile, CInt(StartupModule.CrpOutputEnabled), True, Requested_Output_File, FirmwareFlag, NewOtherList) Then
                            err = 0
                        End If
                    End If

                    Data_Table_DB.Dispose()

                End If

            Else
                Dim ProgramResultFlag As Boolean
                Dim ProgramStatusFlag As Boolean
                ' Without an output file the device is programmed, and err takes ProgramDevice's
                ' result directly, so 0 means success. Its two flags are not used further.
                err = ProgramDevice(OwnerForm, True, Target_RecFile, Target_RecPath, Target_RecCheckSumPattern, Target_RecName, Target_RecCheckSumOffset, calseed, Aux_RecFile, Requested_Calibration_Type, Requested_Target_CF, Requested_Device_Name, Requested_Aux_Device_Name, HexProgLines, VariableList, Requested_Master_ID, Requested_Master_IPAddress, Requested_ECT_Command_CheckSum, ProgramResultFlag, ProgramStatusFlag)
            End If

        Else
            '***********************************************************************
            'Error occured creating calibration. Operation ends here.
            '***********************************************************************
            err = CalibrationFileNotCreated
        End If

        ' The temporary calibration is removed on every path that reaches here. File.Exists
        ' returns False for an empty calseed, and deletion errors are ignored.
        If IO.File.Exists(calseed) Then
            Try
                IO.File.Delete(calseed)
            Catch
            End Try
        End If
        SendDebugMessage(5, "Mem gp1")

        If err = 0 Then
            Return Success
        Else
            Return err
        End If

    End Function

    ''' <summary>
    ''' Forwards all job settings to OmniProgram. It adds the remote device manager, the alter mode,
    ''' the CanCode command flag and CrpOutputEnabled as an Integer. Result and status flags come
    ''' back through the ByRef arguments, and OmniProgram's return value always replaces the initial
    ''' 1.
    ''' </summary>
    Public Function ProgramDevice(ByVal OwnerForm As Form, ByVal ProgramTarget As Boolean, ByVal TargetFile As String, ByVal TargetPath As String, ByVal CheckSumPattern As UInt32, ByVal TargetName As String, ByVal CheckSumOffset As Byte, ByVal CalibrationFile As String, ByVal AuxFile As String, ByVal CalibrationType As Integer, ByVal TargetCF As Integer, ByVal DeviceName As String, ByVal AuxDeviceName As String, ByVal Instructions() As Instruction, ByVal Variables() As KeyValue, ByVal MasterID As Integer, ByVal MasterAddress As String, ByVal DeviceSerial As String, ByRef ResultFlag As Boolean, ByRef StatusFlag As Boolean) As Integer
        Dim Result As Integer = 1
        Result = ApplicationContext.ConfigLocations.ProgramManager.OmniProgram(OwnerForm, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, ProgramTarget, TargetFile, TargetPath, CheckSumPattern, TargetName, CheckSumOffset, CalibrationFile, AuxFile, CalibrationType, TargetCF, DeviceName, AuxDeviceName, DongleStartup.CommandFlags.CanCode, MasterID, MasterAddress, DeviceSerial, CInt(StartupModule.CrpOutputEnabled), Instructions, Variables, ResultFlag, StatusFlag)
        Return Result
    End Function

    ''' <summary>
    ''' Chooses one S-record range for a device. sheetIndex selects MemoryMap rows by
    ''' CalibrationType. A StartRowIndex of 0 or less considers every matched row; otherwise only
    ''' the row at that 1-based position is used. Returns True with XIndex, the addresses and the
    ''' fill byte set once a range is chosen. StartAddress and EndAddress may already be overwritten
    ''' when it returns False.
    ''' </summary>
    Public Function TryReadMemoryMap(ByVal ID As String, ByVal sheetIndex As Integer, ByVal StartRowIndex As Integer, ByRef XIndex As Integer, ByVal MaxSize As Integer, ByRef StartAddress As ULong, ByRef EndAddress As ULong, ByRef FillByte As Byte, ByRef UserCancelledTheOperation As Boolean) As Boolean
        Dim AddressError As Boolean
        Dim Retvalue As Boolean = False
        StartupModule.SharedData.GetDevice_Index(ID)
        Dim TransTabDS As New DataSet
        Dim IsEncoded As Boolean
        Dim IsEncrypted As Boolean
        Dim IsLinux As Boolean
        With StartupModule.SharedData
            ' If the device dataset cannot be read, nothing else runs and the function returns
            ' False.
            If .MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, StartupModule.RemoteDeviceManager, StartupModule.DeviceAlterMode, TransTabDS, ID, IsEncoded, 0, False, False, 0, 0, True, IsEncrypted, False, False) Then
                Dim MasterDeviceNameStringResult As String = ""
                Get_MainDevice_Properties_ByDeviceName(StartupModule.SharedData, StartupModule.ServerNodes(0).ECTCommObj, ApplicationContext.ConfigLocations.DevicesRootPath, False, IsLinux, False, False, TransTabDS, IsEncrypted, ID, MasterDeviceNameStringResult)
                'Get the str record configuration

                Dim MemoryMapDT As DataTable = TransTabDS.Tables("MemoryMap")
                ' Str adds a leading space for non-negative numbers, so it is trimmed; sheetIndex
                ' 2 gives the filter "CalibrationType = 2".
                Dim TEMP_MemoryMapDR() As DataRow = MemoryMapDT.Select("CalibrationType = " & Trim(Str(sheetIndex)))
                Dim SRECORDLIST As New List(Of SRecordRange)
                Dim SRECORDLISTElement As SRecordRange
                Dim SrecIndex As Integer = 0
                Dim ListValidCount As Integer = 0
                ' Without matching rows, without a row in scope or without any of the three
                ' S-record columns, the call returns False without showing a dialog.
                If TEMP_MemoryMapDR.Length <> 0 And MemoryMapDT.Columns.Contains("SRecordStartAddress") And MemoryMapDT.Columns.Contains("SRecordMaxSize") And MemoryMapDT.Columns.Contains("SRecordFill") Then
                    For SrecIndex = 0 To TEMP_MemoryMapDR.Length - 1
                        ' Example: StartRowIndex 2 processes only the second matched row,
                        ' SrecIndex 1.
                        If (StartRowIndex <= 0) Or (StartRowIndex = SrecIndex + 1) Then
                            Dim SRECStartAddressAS As AddressS = StartupModule.ServerNodes(0).ECTCommObj.Get_XA_AMMStartAddress(JalriRia.MainFormController._isDeviceMode, MasterDeviceNameStringResult, TEMP_MemoryMapDR(SrecIndex), "SRecordStartAddress")
                            Dim SRECMaxSizeString As String = StringaNonNull(TEMP_MemoryMapDR(SrecIndex), "SRecordMaxSize")
                            Dim SRECFillString As String = StringaNonNull(TEMP_MemoryMapDR(SrecIndex), "SRecordFill")
                            ' A row needs a valid start address plus non-empty max size and fill
                            ' texts; otherwise AddressError is set.
                            If SRECStartAddressAS.IsOK And SRECMaxSizeString <> "" And SRECFillString <> "" Then
                                StartAddress = SRECStartAddressAS.ReadOnlyAddressValue
                                ' The max size text is converted with the module's tolerant parser
                                ' and stored as ULong.
                                Dim externalSRECMaxSize As ULong = CULng(ValTollerante_EsaDecSeparatori(SRECMaxSizeString, False))
                                If StartAddress >= 0 And externalSRECMaxSize > 0 Then
                                    ' End is inclusive: start 0x8000 with size 0x1000 gives end
                                    ' 0x8FFF. A max size of 0 is treated as an address error.
                                    EndAddress = StartAddress + (externalSRECMaxSize - 1)
                                    SRECORDLISTElement = New SRecordRange With _
                                    {.RecordId = SrecIndex + 1, .StartAddress = StartAddress, .EndAddress = EndAddress, .FillByte = SRECFillString, .SourceDescription = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE", Nothing)}
                                    ListValidCount += 1
                                    SRECORDLIST.Add(SRECORDLISTElement)
                                    ' A positive caller MaxSize that differs from the table size
                                    ' adds a second candidate with the same start. For example,
                                    ' MaxSize 0x800 gives 0x8000 to 0x87FF, labelled with the
                                    ' file-size source.
                                    If MaxSize > 0 And Not MaxSize = externalSRECMaxSize Then
                                        EndAddress = StartAddress + (MaxSize - 1)
                                        SRECORDLISTElement = New SRecordRange With _
                                                {.RecordId = SrecIndex + 1, .StartAddress = StartAddress, .EndAddress = EndAddress, .FillByte = SRECFillString, .SourceDescription = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE", Nothing)}
                                        ListValidCount += 1
                                        SRECORDLIST.Add(SRECORDLISTElement)
                                    End If
                                Else
                                    AddressError = True
                                End If
                            Else
                                AddressError = True
                            End If
                        End If
                    Next
                    ' An error in any row in scope discards all candidates; rows outside
                    ' StartRowIndex are not checked.
                    If Not AddressError And SRECORDLIST.Count > 0 Then
                        ' With one candidate, or in silent mode, no dialog is shown and the first
                        ' candidate is taken: the table-size range of the first row in scope.
                        If SRECORDLIST.Count = 1 Or StartupModule.SilentMode Then
                            XIndex = SRECORDLIST(0).RecordId
                            StartAddress = SRECORDLIST(0).StartAddress
                            EndAddress = SRECORDLIST(0).EndAddress
                            ' The fill text is converted only now; a value above 255 makes CByte
                            ' throw.
                            FillByte = CByte(ValTollerante_EsaDecSeparatori(SRECORDLIST(0).FillByte, False))
                            Retvalue = True
                        Else
                            ' With several candidates the user picks exactly one from a list
                            ' dialog.
                            Dim frm As New FrmListaStringhePlain

                            Carico_lingua_form(MessageTexts.DialogTexts.AppMenuFile, StartupModule.LanguageCode, frm, "frmListaStringhePlain", False)
                            With frm
                                .SearchVisible = False
                                .My_MultiSelectFlag = False '= Allows only one string to be selected (Default is TRUE)

                                .My_RecordsCount = 0
                                .My_Record = Nothing
                                .My_List = New DataTable
                                .My_Rowfilter = ""
                                .My_List.Columns.Add(AggiungiCampo("ID", 3, Nothing))
                                .My_List.Columns.Add(AggiungiCampo("Start", 10, Nothing))
                                .My_List.Columns.Add(AggiungiCampo("End", 10, Nothing))
                                .My_List.Columns.Add(AggiungiCampo("Source", 10, Nothing))
                                .My_List.Columns.Add(AggiungiCampo("FillByte", 10, Nothing))
                                .Text = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_TITLE", Nothing)

                                Dim NewRow As DataRow

                                For I As Integer = 0 To SRECORDLIST.Count - 1
                                    NewRow = .My_List.NewRow
                                    NewRow("ID") = SRECORDLIST(I).RecordId
                                    ' Addresses are shown as "0x" plus hex and read back from the
                                    ' chosen row with the same tolerant parser, so the shown text
                                    ' is what gets parsed.
                                    NewRow("Start") = "0x" & Hex(SRECORDLIST(I).StartAddress)
                                    NewRow("End") = "0x" & Hex(SRECORDLIST(I).EndAddress)
                                    NewRow("FillByte") = SRECORDLIST(I).FillByte
                                    NewRow("Source") = SRECORDLIST(I).SourceDescription
                                    .My_List.Rows.Add(NewRow)
                                Next


                                ' Four column names with localised headers are shown. FillByte is
                                ' not among them, but it stays in the table and is read back
                                ' below.
                                .My_ColumnNamesToShowInTheVariableList = New String(3, 1) {}

                                .My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"  ' name of column to display
                                .My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ID", Nothing)

                                .My_ColumnNamesToShowInTheVariableList(1, 0) = "Start"  ' name of column to display
                                .My_ColumnNamesToShowInTheVariableList(1, 1) = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS", Nothing)

                                .My_ColumnNamesToShowInTheVariableList(2, 0) = "End"  ' name of column to display
                                .My_ColumnNamesToShowInTheVariableList(2, 1) = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS", Nothing)

                                .My_ColumnNamesToShowInTheVariableList(3, 0) = "Source"  ' name of column to display
                                .My_ColumnNamesToShowInTheVariableList(3, 1) = DeviceGridUtilities.DeviceGridHelper.GetLocalizedMenuText("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE", Nothing)

                                .CaricaValori()

                                Dim OldVal As Boolean = StartupModule.IsServerConnected
                                ' IsServerConnected is forced True while the modal dialog is open
                                ' and restored to its old value afterwards.
                                StartupModule.IsServerConnected = True
                                .ShowDialog(AppForms.AppContext.MainFormContainer.frmMDI)
                                StartupModule.IsServerConnected = OldVal

                                ' No selected record means the dialog was cancelled, which the
                                ' caller learns through UserCancelledTheOperation.
                                If .My_Record Is Nothing Then
                                    UserCancelledTheOperation = True
                                    Retvalue = False
                                    .Dispose()
                                Else
                                    ' The selected ID is converted with Val, and the other fields
                                    ' with the tolerant parser.
                                    XIndex = CInt(Val(.My_Record(0)("ID")))
                                    StartAddress = CULng(ValTollerante_EsaDecSeparatori(CStr(.My_Record(0)("Start")), False))
                                    EndAddress = CULng(ValTollerante_EsaDecSeparatori(CStr(.My_Record(0)("End")), False))
                                    FillByte = CByte(ValTollerante_EsaDecSeparatori(CStr(.My_Record(0)("FillByte")), False))

                                    Retvalue = True
                                    .Dispose()
                                End If
                            End With
                        End If
                    End If
                End If
            End If
        End With
        ' The device dataset is disposed whether or not a range was chosen.
        TransTabDS.Dispose()
        Return Retvalue
    End Function

    ''' <summary>
    ''' Maps calibration extensions to a type: .TAB, .TABX and .CDFX give 1, .LRN and .LRNX give 2,
    ''' .ECF and .ECFX give 3. Any other extension clears IsCalibration and leaves CalibrationType
    ''' unchanged. When called from RunAssignments, a recognised extension overrides the type set by
    ''' setCalibrationType.
    ''' </summary>
    Public Sub ClassifyCalibrationFile(ByVal FileName As String, ByRef IsCalibration As Boolean, ByRef CalibrationType As Integer)
        Select Case IO.Path.GetExtension(FileName.ToUpper)
            Case ".TAB", ".TABX", ".CDFX" '= CALIBRAZIONI
                IsCalibration = True
                CalibrationType = 1
            Case ".ECF", ".ECFX" '= ECF
                IsCalibration = True
                CalibrationType = 3
            Case ".LRN", ".LRNX" '= CALIBRAZIONI
                IsCalibration = True
                CalibrationType = 2
            Case Else
                IsCalibration = False
        End Select

    End Sub

End Module
End Namespace
