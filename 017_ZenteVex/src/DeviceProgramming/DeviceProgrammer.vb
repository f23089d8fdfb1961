' Programs a device from a workspace XML file and restores saved device selections in grids.
' LoadAssignmentsAndProgram first substitutes the editor dictionary's variables into the workspace
' file. It then reads the Assignments and Instructions tables and may reconnect the session. If a
' calibration file is named, it converts that file to a temporary binary through
' PrepareCalibrationFile, and then hands everything to ExecuteOmniProgram. For S-record files,
' PrepareCalibrationFile uses CheckFileWithSRecord, which asks ResolveSRecordAddressRange for the
' memory range and may show a picker dialog. The calibration paths share the module-level
' CalibrationDataSet and IsDeviceEncrypted, and results travel back as the integer codes declared
' at the top.
Namespace DeviceProgramming
Friend Module DeviceProgrammer
    ''' <summary>
    ''' Result codes that LoadAssignmentsAndProgram returns. Zero means success; a non-zero code
    ''' from the programmer call is passed through unchanged, so any other value is an error.
    ''' </summary>
    Public SuccessCode As Integer = 0
    Public ErrorReadingDataSet As Integer = 10001
    Public ErrorMissingAssignmentsTable As Integer = 10002
    Public ErrorMissingInstructionsTable As Integer = 10003
    Public ErrorMissingFileNames As Integer = 10010
    Public ErrorFileNotFound As Integer = 10011
    Public ErrorCalibrationFileMissing As Integer = 10012
    Public ErrorInvalidParameters As Integer = 10014
    Public ErrorInvalidAddressParameters As Integer = 10015
    Public ErrorInvalidKeyValueList As Integer = 10021
    Public ErrorUnexpectedException As Integer = 10100
    Public ErrorGenericFailure As Integer = 10200

    ''' <summary>
    ''' Module-level state that every calibration path passes to
    ''' GetMainDevicePropertiesByDeviceFullName. The CDFX path then hands CalibrationDataSet to
    ''' ReadCdfx and copies IsDeviceEncrypted onto the calibration object.
    ''' </summary>
    Public CalibrationDataSet As System.Data.DataSet
    Public SessionStatusText As String
    Public SelectedDeviceIndex As Integer
    Public IsDeviceEncrypted As Boolean
    Public IsSecureAccessEnabled As Boolean
    Public IsAutoSelectEnabled As Boolean
    Public IsVerboseLoggingEnabled As Boolean
    Public IsSimulationMode As Boolean

    ''' <summary>
    ''' Selects the grid row for a saved device ID and expands a parent node if the device sits
    ''' under it. The scan treats the top-level rows as ordered by Devices ID. For example, with
    ''' saved ID 7 and rows with IDs 3, 5 and 9, the row with ID 9 is the first larger one, so the
    ''' node for the row with ID 5 is searched for a child with ID 7. If that child is found, the
    ''' node is expanded and the second attempt finds the now-visible child row.
    ''' </summary>
    Public Sub SelectDeviceRowInTree(ByRef grid As AdvancedDataGridView.TreeGridView, ByVal settingsSection As String, ByVal settingsKey As String)
        Dim found As Boolean

        Dim savedIndex As Integer
        ' An empty grid has nothing to select, and the fallback below would index a row that does
        ' not exist.
        If PreferenceStore.ProgrammingHelpers.CountRows(grid) = 0 Then Exit Sub
        savedIndex = PreferenceStore.ProgrammingHelpers.ReadDeviceIndexSetting(settingsSection, settingsKey)
        ' A negative saved value skips all selection, including the fallback.
        If savedIndex >= 0 Then
            Dim attempt As Integer
            ' Two passes are needed because expanding a node on the first pass only adds the child
            ' rows to grid.Rows; the second pass then meets the child in the equality branch.
            For attempt = 1 To 2
                For rowIndex As Integer = 0 To grid.Rows.Count - 1
                    Dim deviceIndex As Integer
                    Dim deviceID As Integer
                    deviceIndex = grid.Rows(rowIndex).Cells("DeviceIndexColumn").Value
                    ' Each grid row stores a position in the Devices table, and the comparison is
                    ' made on that row's ID column, not on the position.
                    deviceID = ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows(deviceIndex).Item("ID")
                    If deviceID > savedIndex Then
                        ' If the very first row already has a larger ID, there is no earlier node
                        ' to look under, so the pass ends without a match.
                        If rowIndex <= 0 Then Exit For
                        Dim parentNode As AdvancedDataGridView.TreeGridNode
                        parentNode = grid.GetNodeForRow(grid.Rows(rowIndex - 1))
                        For Each childNode As AdvancedDataGridView.TreeGridNode In parentNode.Nodes
                            Dim childIndex As Integer
                            childIndex = childNode.Cells(grid.Columns("DeviceIndexColumn").Index).Value
                            If CInt(ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows(childIndex).Item("ID")) = savedIndex Then
                                parentNode.Expand()
                                ' The jump lands just after the row loop with found still False,
                                ' so the outer loop starts the second pass over the expanded grid.
                                GoTo ExitForLoop1
                            End If
                        Next
                        ' No child matched, so the scan stops here; rows after this one are not
                        ' examined in this pass.
                        Exit For
                    ElseIf deviceID = savedIndex Then
                        grid.Rows(rowIndex).Selected = True
                        If grid.Rows(rowIndex).Visible Then
                            ' Setting the scroll position can throw, for example for a row the
                            ' grid cannot scroll to; the error is ignored so the row still becomes
                            ' selected and current.
                            Try
                                grid.FirstDisplayedScrollingRowIndex = rowIndex
                            Catch
                            End Try

                            ' Making a cell current moves the grid's current row to the match; the
                            ' first displayed column is used so the view does not scroll sideways.
                            grid.CurrentCell = grid.Rows(rowIndex).Cells(grid.FirstDisplayedScrollingColumnIndex)
                        End If
                        found = True
                        Exit For
                    End If
                Next
ExitForLoop1:
                If found Then Exit For
            Next
            ' Fallback when neither pass matched: here the saved value is used as a row position
            ' in the Devices table, and it must lie inside that table.
            If Not found AndAlso grid.Rows.Count > 0 AndAlso (savedIndex >= 0 And savedIndex < ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows.Count) Then
                Dim savedDeviceName As String
                Dim lastRow As Integer
                Dim lastDeviceIndex As Integer
                Dim lastDeviceName As String
                savedDeviceName = CStr(ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows(savedIndex).Item("DeviceName"))
                lastRow = grid.Rows.Count - 1
                lastDeviceIndex = grid.Rows(lastRow).Cells("DeviceIndexColumn").Value
                lastDeviceName = ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows(lastDeviceIndex).Item("DeviceName")
                ' The fallback applies only when the saved device has the same name as the last
                ' row's device and that device has a non-empty ELFName. In that case the saved
                ' entry is looked for among the children of the last node.
                If savedDeviceName = lastDeviceName AndAlso CStr(ApplicationState.ApplicationState.SharedData.DevicesDataSet.Tables("Devices").Rows(lastDeviceIndex).Item("ELFName")) <> "" Then
                    grid.GetNodeForRow(grid.Rows(lastRow)).Expand()
                    Dim rowIndex As Integer
                    ' The upper bound is evaluated after Expand, so the loop covers the last row
                    ' and all of its newly shown children.
                    For rowIndex = lastRow To grid.Rows.Count - 1
                        If CInt(grid.Rows(rowIndex).Cells("DeviceIndexColumn").Value) = savedIndex Then
                            grid.Rows(rowIndex).Selected = True
                            If grid.Rows(rowIndex).Visible Then
                                Try
                                    grid.FirstDisplayedScrollingRowIndex = rowIndex
                                Catch ex As Exception
                                End Try
                                grid.CurrentCell = grid.Rows(rowIndex).Cells(grid.FirstDisplayedScrollingColumnIndex)
                            End If
                            found = True
                            Exit Sub
                        End If
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Flat-grid version of the selection: it matches the saved value against each row's "ID" cell,
    ''' with no nodes to expand. An empty grid simply skips the loop.
    ''' </summary>
    Public Sub SelectDeviceRow(ByRef grid As System.Windows.Forms.DataGridView, ByVal settingsSection As String, ByVal settingsKey As String)
        Dim found As Boolean
        Dim savedIndex As Integer
        savedIndex = PreferenceStore.ProgrammingHelpers.ReadDeviceIndexSetting(settingsSection, settingsKey)
        If savedIndex >= 0 Then
            Dim attempt As Integer
            ' Nothing changes between the two passes here, so the second pass gives the same
            ' result as the first.
            For attempt = 1 To 2
                For rowIndex As Integer = 0 To grid.Rows.Count - 1
                    If CInt(grid.Rows(rowIndex).Cells("ID").Value) = savedIndex Then
                        grid.Rows(rowIndex).Selected = True
                        If grid.Rows(rowIndex).Visible Then
                            Try
                                grid.FirstDisplayedScrollingRowIndex = rowIndex
                            Catch ex As Exception
                            End Try
                            grid.CurrentCell = grid.Rows(rowIndex).Cells(grid.FirstDisplayedScrollingColumnIndex)
                        End If
                        found = True
                        Exit For
                    End If
                Next
                If found Then Exit For
            Next
        End If
    End Sub

    ''' <summary>
    ''' Removes six settings keys for one device. For a prefix "Dev" it removes Dev0, Dev0Name,
    ''' Dev1, Dev1Name, Dev and DevName. Trim strips the leading space that Str puts before
    ''' non-negative numbers, so the key is "Dev0" rather than "Dev 0".
    ''' </summary>
    Public Sub ClearSettingsForDevice(ByVal section As String, ByVal keyPrefix As String)
        Dim slot As Byte

        For slot = 0 To 1
            ApplicationState.ApplicationState.SharedData.Cancella_Settaggi(ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, PreferenceStore.ProgrammingHelpers.SettingsFileName, section, keyPrefix & Trim(Str(slot)), False)
            ApplicationState.ApplicationState.SharedData.Cancella_Settaggi(ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, PreferenceStore.ProgrammingHelpers.SettingsFileName, section, keyPrefix & Trim(Str(slot)) & "Name", False)
        Next

        ApplicationState.ApplicationState.SharedData.Cancella_Settaggi(ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, PreferenceStore.ProgrammingHelpers.SettingsFileName, section, keyPrefix, False)
        ApplicationState.ApplicationState.SharedData.Cancella_Settaggi(ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, PreferenceStore.ProgrammingHelpers.SettingsFileName, section, keyPrefix & "Name", False)
    End Sub
    ''' <summary>
    ''' Parses the workspace, checks the files it names, prepares any calibration binary and runs
    ''' the programmer. It returns SuccessCode or one of the error codes. fileNames is appended to
    ''' rather than replaced: it receives the program and calibration names joined by "; ", or an
    ''' explanatory text when no file is named.
    ''' </summary>
    Public Function LoadAssignmentsAndProgram(ByVal ownerForm As System.Windows.Forms.Form, ByRef fileNames As String) As Integer

        Dim txtFilename As String = ""
        Dim txtModuleEditor As String = ""
        Dim lngAreaAddress As UInteger = 0
        Dim txtFileOption As String = ""
        Dim bytMCU As Byte = 0
        Dim txtCalibrationFileName As String = ""
        Dim lngCalibrationFileInternalAreaAddress As Integer = 0
        Dim intCalibrationFormat As Integer = -1
        Dim txtTargetDevice As String = ""
        Dim txtAuxiliaryDevice As String = ""
        Dim dtsCdfx As System.Data.DataSet
        Dim arrParameters As String()
        Dim arrKeyValuePairs As CalneZa.CommonModuleAC.KeyValue()

        ' Starting with empty arrays lets ExecuteOmniProgram receive valid arrays when the
        ' workspace has no setEnvironmentVariables row or no instructions.
        ReDim arrKeyValuePairs(-1)

        Dim instruction_passed_to_omni() As TalvaLor.Programming.Instruction

        ReDim instruction_passed_to_omni(-1)

        ' Defaults used when no setTargetDeviceSN or setMasterID row is present: serial "0" and
        ' master ID type 1.
        Dim strMasterIDProVar As String = "0"

        Dim intMasterIDType As Integer = 1
        Dim strBaseAddress As String = ""
        Dim intFileDeviceIndex As Integer = -1
        'legge le variabili d'ambiente da module.edt
        Dim txt As String
        Dim dtsEdt As System.Data.DataSet


        ' The editor file exists only in some setups; when it is absent, the workspace is read
        ' without substitution.
        If System.IO.File.Exists(ApplicationState.ApplicationState.EditorFilePath) Then
            Try
                ' The whole workspace is loaded as text so that each dictionary Name can be
                ' replaced literally by its Value.
                txt = System.IO.File.ReadAllText(ApplicationState.ApplicationState.WorkspaceFilePath) 'carico tutto il file Workspace.xml
                dtsEdt = New System.Data.DataSet
                dtsEdt.ReadXml(ApplicationState.ApplicationState.EditorFilePath, System.Data.XmlReadMode.ReadSchema)
                ' Substitution requires a Dictionary table with both Name and Value columns;
                ' otherwise the workspace text is left unchanged.
                If dtsEdt.Tables.Contains("Dictionary") AndAlso (dtsEdt.Tables("Dictionary").Columns.Contains("Name") And dtsEdt.Tables("Dictionary").Columns.Contains("Value")) Then
                    'sostituisco le variabili con i valori
                    For Each dr As System.Data.DataRow In dtsEdt.Tables("Dictionary").Rows
                        Dim variable As String = CStr(dr("Name"))
                        Dim value As String = CStr(dr("Value"))
                        ' Replacements run in the order of the dictionary rows, so a value that
                        ' contains a later row's name is replaced again by that later row.
                        txt = txt.Replace(variable, value)

                        ' The value of [VAR_IPADDR] is kept as the base address; it later decides
                        ' whether the session reconnects.
                        If variable = "[VAR_IPADDR]" Then strBaseAddress = value


                    Next
                    'Scrivo il file XML modificato (senza varibili)
                    System.IO.File.WriteAllText(ApplicationState.ApplicationState.WorkspaceFilePath, txt)
                End If

            Catch ex As Exception 'Errore di validità XML
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                ' Any read, parse or write failure in this block, including a failure to rewrite
                ' the workspace, ends the call with ErrorUnexpectedException.
                Return ErrorUnexpectedException
            End Try

        End If


        dtsCdfx = New System.Data.DataSet
        Try
            ' The workspace is read after substitution. It is overwritten in place, so the
            ' placeholders are already gone on later runs. Both the Assignments and Instructions
            ' tables must be present.
            dtsCdfx.ReadXml(ApplicationState.ApplicationState.WorkspaceFilePath)
            If dtsCdfx.Tables.Contains("Assignments") = False Then Return ErrorMissingAssignmentsTable
            If dtsCdfx.Tables.Contains("Instructions") = False Then Return ErrorMissingInstructionsTable
        Catch ex As Exception 'Errore di validità XML
            CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
            Return ErrorReadingDataSet
        End Try

        arrParameters = New String() {}

        'prendo solo il value delle variabili d'ambiente 
        Dim i As Integer
        Dim rowFile As System.Data.DataRow
        ' The rows are processed in table order, and a later row of the same Type overwrites the
        ' values set by an earlier one.
        For i = 0 To dtsCdfx.Tables("Assignments").Rows.Count - 1
            rowFile = dtsCdfx.Tables("Assignments").Rows(i)
            ' VB Split of an empty string returns one empty element, so arrParameters(0) exists
            ' for the single-value types even when Parameters is blank.
            arrParameters = Split(CalneZa.StringModule.StringaNonNull(rowFile, "Parameters"), ",")

            Select Case CStr(rowFile("Type"))
                Case "setFile"
                    Dim ParamString As String = CalneZa.StringModule.StringaNonNull(rowFile, "Parameters").Trim
                    If ParamString = "" Then
                        Continue For
                    End If
                    Dim ParamList() As String = Split(ParamString, ",")
                    If ParamList.Length <= 0 Then
                        Continue For
                    End If

                    ' The previous setFile values are cleared so that a shorter parameter list
                    ' does not inherit fields from an earlier row.
                    txtFilename = ""
                    txtModuleEditor = ""
                    lngAreaAddress = 0
                    txtFileOption = ""
                    bytMCU = 0

                    Try
                        ' The fields are positional: file name, module editor, area address, file
                        ' option, MCU. For example, "a.hex, , 4096" gives file "a.hex", an empty
                        ' editor and address 4096. A sixth field, or an address or MCU value that
                        ' does not convert to UInteger or Byte (such as "300"), returns
                        ' ErrorInvalidParameters.
                        For ii = 0 To UBound(ParamList)
                            Select Case ii
                                Case 0
                                    txtFilename = Trim(ParamList(0))
                                Case 1
                                    txtModuleEditor = Trim(ParamList(1))
                                Case 2
                                    lngAreaAddress = ParamList(2)
                                Case 3
                                    txtFileOption = Trim(ParamList(3))
                                Case 4
                                    bytMCU = ParamList(4)

                                Case Else
                                    Return ErrorInvalidParameters
                            End Select
                        Next
                    Catch ex As Exception
                        CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                        Return ErrorInvalidParameters
                    End Try

                    ' Without a file option, the module editor must be empty and a named file must
                    ' exist. With a file option, a file name is rejected, and that case also
                    ' reports ErrorFileNotFound.
                    If txtFileOption = "" Then
                        If txtModuleEditor <> "" Then
                            Return ErrorInvalidParameters
                        Else
                            If txtFilename <> "" And Not System.IO.File.Exists(txtFilename) Then Return ErrorFileNotFound
                        End If
                    Else
                        If txtFilename <> "" Then Return ErrorFileNotFound
                    End If

                Case "setCalibrationFile"

                    ' The format is reset on each setCalibrationFile row, but the file name keeps
                    ' an earlier value when this row's parameters are blank.
                    intCalibrationFormat = 0
                    Dim ParamString As String = CalneZa.StringModule.StringaNonNull(rowFile, "Parameters").Trim
                    If ParamString <> "" Then
                        Dim ParamList() As String = Split(ParamString, ",")
                        If ParamList.Length > 0 Then
                            Try
                                For ii = 0 To UBound(ParamList)
                                    Select Case ii
                                        Case 0
                                            txtCalibrationFileName = Trim(ParamList(0))
                                        Case 1
                                            ' The second field is 1-based and is stored 0-based:
                                            ' "1" becomes 0, while "0" or a negative value fails
                                            ' the check below.
                                            intCalibrationFormat = CInt(ParamList(1)) - 1

                                        Case Else
                                            Return ErrorInvalidAddressParameters
                                    End Select

                                    ' The check runs after every field. After the first field the
                                    ' format is still 0, which passes.
                                    If intCalibrationFormat < 0 Then
                                        Return ErrorInvalidAddressParameters
                                    End If
                                Next
                            Catch ex As Exception
                                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                                Return ErrorInvalidAddressParameters
                            End Try
                        End If
                    End If


                    ' A named calibration file that does not exist stops the run before any
                    ' programming.
                    If txtCalibrationFileName <> "" And Not System.IO.File.Exists(txtCalibrationFileName) Then Return ErrorCalibrationFileMissing

                Case "setTargetDeviceName"
                    txtTargetDevice = Trim(arrParameters(0))
                    ' The device index resolved from the name is passed later to
                    ' PrepareCalibrationFile; it stays -1 when no row names a target device.
                    intFileDeviceIndex = ApplicationState.ApplicationState.SharedData.GetDevice_Index(txtTargetDevice)

                Case "setAuxiliaryDeviceName"
                    txtAuxiliaryDevice = Trim(arrParameters(0))
                Case "setMasterID"
                    ' Only "efinet", in any letter case, changes the type, to 20. Other values
                    ' leave the current type, so a later non-efinet row does not undo an earlier
                    ' efinet row.
                    Select Case LCase(arrParameters(0))
                        Case "efinet"
                            intMasterIDType = 20
                        Case Else

                    End Select

                Case "setTargetDeviceSN"
                    strMasterIDProVar = Trim(arrParameters(0))

                Case "setEnvironmentVariables"
                    Dim ParamString As String = CalneZa.StringModule.StringaNonNull(rowFile, "Parameters").Trim
                    If ParamString = "" Then
                        Continue For
                    End If
                    Dim ParamList() As String = Split(ParamString, ",")
                    If ParamList.Length <= 0 Then
                        Continue For
                    End If

                    ' A later setEnvironmentVariables row replaces the whole list. Each
                    ' comma-separated item must hold exactly one "=": "A=1, B=2" gives the pairs
                    ' A/1 and B/2, while "A" or "A=1=2" returns ErrorInvalidKeyValueList.
                    ReDim arrKeyValuePairs(UBound(ParamList))

                    Dim j As Integer
                    Dim KeyValuePairs() As String


                    For j = 0 To UBound(ParamList)


                        KeyValuePairs = Split(ParamList(j), "=")
                        If KeyValuePairs.Length = 2 Then
                            arrKeyValuePairs(j).Key = KeyValuePairs(0).Trim
                            arrKeyValuePairs(j).Value = KeyValuePairs(1).Trim


                        Else
                            Return ErrorInvalidKeyValueList
                        End If
                    Next
            End Select

        Next
        ' The session reconnects only for the efinet master type when the dictionary supplied an
        ' address that differs from the current one. This happens before the file-name check
        ' below.
        If intMasterIDType = 20 AndAlso strBaseAddress <> "" Then
            If strBaseAddress <> ProjectSession.CurrentAddress Then
                ProjectSession.Disconnect()
                ProjectSession.Connect(strBaseAddress, True)
            End If
        End If

        If dtsCdfx.Tables("Instructions").Rows.Count > 0 Then
            Dim content As String
            Dim dataRows() As System.Data.DataRow
            ' Only write, pause and readInLoop rows are kept, sorted by their Index column. Array
            ' slot i therefore follows that order rather than the table's row order.
            dataRows = dtsCdfx.Tables("Instructions").Select("Name = 'write' or Name = 'pause' or Name = 'readInLoop'", "Index")
            ReDim instruction_passed_to_omni(CType(dataRows.Length() - 1, Integer))

            For i = 0 To CType((dataRows.Length() - 1), Integer)
                content = dataRows(i).Item("Name")

                Select Case content
                    Case "write", "pause", "readInLoop"
                        instruction_passed_to_omni(i).CommandID = dataRows(i).Item("Name")
                        ' Each instruction's parameters are its comma-split Parameters text; a
                        ' blank value gives one empty parameter.
                        arrParameters = Split(CType(dataRows(i).Item("Parameters"), String), ",")
                        ReDim instruction_passed_to_omni(i).Parameters(arrParameters.Length() - 1)
                        instruction_passed_to_omni(i).Parameters = arrParameters
                        instruction_passed_to_omni(i).Stage = dataRows(i).Item("Stage")

                    Case Else
                End Select
            Next
        End If

        ' A file option alone is enough to continue, even when both file names are empty.
        If txtFilename = "" And txtCalibrationFileName = "" And txtFileOption = "" Then
            fileNames = "Missing file names. File fields (setFile, setCalibrationFile) are empty"
            Return ErrorMissingFileNames
        Else
            ' For example, "a.hex" and "cal.s19" produce "a.hex; cal.s19" when fileNames starts
            ' empty.
            If txtFilename <> "" Then fileNames &= txtFilename
            If txtCalibrationFileName <> "" Then
                If fileNames <> "" Then fileNames &= "; "
                fileNames &= txtCalibrationFileName
            End If
        End If

        Dim intReturnCheckFile As Integer
        CalneZa.MessageModule.SendDebugMessage(5, "Mem gp0")


        intReturnCheckFile = 0
        Dim strTempBinFile As String = ""
        Dim bCheckFileOK As Boolean = False
        Dim bChecksumOK As Boolean
        Dim bTempFileCreated As Boolean
        Dim bKnownCalibrationFile As Boolean
        ' The temporary path is only a random name here; a file exists there only if the
        ' preparation step writes one.
        If txtCalibrationFileName.Trim <> "" Then
            'definisco file temp
            strTempBinFile = System.IO.Path.Combine(System.IO.Path.GetTempPath(), System.IO.Path.GetRandomFileName())

            ' The calibration type from the extension lands in
            ' lngCalibrationFileInternalAreaAddress, which stays 0 for an unknown extension. It is
            ' then passed as PrepareCalibrationFile's calibration type.
            Call ClassifyCalibrationFile(txtCalibrationFileName, bKnownCalibrationFile, lngCalibrationFileInternalAreaAddress)

            'controllo file
            bCheckFileOK = PrepareCalibrationFile(intFileDeviceIndex, lngCalibrationFileInternalAreaAddress, intCalibrationFormat, txtCalibrationFileName, strTempBinFile)
        Else
            ' With no calibration file there is nothing to convert, so programming proceeds with
            ' an empty temporary path.
            strTempBinFile = ""
            bCheckFileOK = True
        End If


        ' Programming runs only when the calibration file was prepared, and it is called with
        ' writeToDevice set to True.
        If bCheckFileOK Then
            'invio il file
            intReturnCheckFile = ExecuteOmniProgram(ownerForm, True, txtFilename, txtModuleEditor, lngAreaAddress, txtFileOption, bytMCU, strTempBinFile, txtCalibrationFileName, lngCalibrationFileInternalAreaAddress, intCalibrationFormat, txtTargetDevice, txtAuxiliaryDevice, instruction_passed_to_omni, arrKeyValuePairs, intMasterIDType, strBaseAddress, strMasterIDProVar, bTempFileCreated, bChecksumOK)
        Else
            ' A failed calibration preparation is reported only as ErrorGenericFailure; the
            ' specific reason was shown or logged inside PrepareCalibrationFile.
            intReturnCheckFile = ErrorGenericFailure
        End If
        'cancellazione del file temporaneo
        If System.IO.File.Exists(strTempBinFile) Then
            Try
                System.IO.File.Delete(strTempBinFile)
            Catch ex As Exception
            End Try
        End If


        CalneZa.MessageModule.SendDebugMessage(5, "Mem gp1")
        ' A zero result from the programmer is mapped to SuccessCode; any other value is returned
        ' as the error code.
        If intReturnCheckFile = 0 Then
            Return SuccessCode
        End If
        Return intReturnCheckFile
    End Function

    ''' <summary>
    ''' Forwards the call to OmniProgram and adds the application-wide remote interface,
    ''' AlterDevice, ProgrammingOptions and ProgrammingMode. OmniProgram's result is returned
    ''' unchanged, and tempFileCreated and checksumOK are passed on to it by reference.
    ''' </summary>
    Public Function ExecuteOmniProgram(ByVal ownerForm As System.Windows.Forms.Form, ByVal writeToDevice As Boolean, ByVal txtFilename As String, ByVal txtModuleEditor As String, ByVal lngAreaAddress As UInteger, ByVal txtFileOption As String, ByVal bytMCU As Byte, ByVal txtTempBinFile As String, ByVal txtCalibrationFileName As String, ByVal calibrationAreaAddress As Integer, ByVal calibrationFormat As Integer, ByVal txtTargetDevice As String, ByVal txtAuxiliaryDevice As String, ByVal instructions() As TalvaLor.Programming.Instruction, ByVal environmentVariables() As CalneZa.CommonModuleAC.KeyValue, ByVal masterIDType As Integer, ByVal baseAddress As String, ByVal targetSerialNumber As String, ByRef tempFileCreated As Boolean, ByRef checksumOK As Boolean) As Integer

        Dim functionReturnValue As Integer

        functionReturnValue = PreferenceStore.ProgrammingHelpers.Programmer.OmniProgram(ownerForm, ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, writeToDevice, txtFilename, txtModuleEditor, lngAreaAddress, txtFileOption, bytMCU, txtTempBinFile, txtCalibrationFileName, calibrationAreaAddress, calibrationFormat, txtTargetDevice, txtAuxiliaryDevice, ExecutionContext.ProgrammingOptions, masterIDType, baseAddress, targetSerialNumber, ApplicationState.ApplicationState.ProgrammingMode, instructions, environmentVariables, tempFileCreated, checksumOK)

        Return functionReturnValue

    End Function

    ''' <summary>
    ''' Converts a calibration file into the raw binary at txtTempBinFile, choosing the method by
    ''' extension. A blank name counts as success because there is nothing to convert; a missing
    ''' file fails. A non-ASCII, non-XML file with another extension returns True without writing
    ''' the temporary file.
    ''' </summary>
    Public Function PrepareCalibrationFile(ByVal intDeviceIndex As Integer, ByVal intCalibrationType As Integer, ByVal intCalibrationFormat As Integer, ByVal txtCalibrationFile As String, ByVal txtTempBinFile As String) As Boolean

        Dim txtPath As String = ""
        Dim txtFileName As String = ""
        Dim txtShortExtension As String = ""

        If txtCalibrationFile.Trim = "" Then
            Return True
        End If
        If Not System.IO.File.Exists(txtCalibrationFile) Then
            Return False
        End If

        CalneZa.FileModule.dividi_nome_file(txtCalibrationFile, txtPath, txtFileName, txtShortExtension)

        Dim devicenameAlter_txtArray As String = ApplicationState.ApplicationState.SharedData.GetDevice_PathAndCompleteName(intDeviceIndex)

        ' The extension keeps its dot and is upper-cased, so "cal.s19" matches ".S19".
        Dim extensionFile As String = IO.Path.GetExtension(txtCalibrationFile)


        Select Case extensionFile.ToUpper
            Case ".S19", ".S28", ".S37"

                'conversione da S-record a binario base 0
                Dim Currently_Encrypted_Device_txtName As String = ""
                Dim bMainDevice As Boolean

                ' The device properties are looked up from the device's full path, with the
                ' module-level CalibrationDataSet and IsDeviceEncrypted, before the S-record
                ' conversion.
                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceFullName(ApplicationState.ApplicationState.SharedData, ApplicationState.ApplicationState.Connections(0).ECTCommObj, PreferenceStore.ProgrammingHelpers.DevicesRootPath, False, bMainDevice, False, False, CalibrationDataSet, IsDeviceEncrypted, Currently_Encrypted_Device_txtName, devicenameAlter_txtArray)

                Dim bOK As Boolean = False
                ' Any exception from the S-record conversion is logged and reported as False, so
                ' the caller sees a plain failure.
                Try
                    bOK = CheckFileWithSRecord(txtCalibrationFile, txtTempBinFile, intDeviceIndex, intCalibrationType, intCalibrationFormat)
                Catch ex As Exception
                    GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message)
                    Return False
                End Try

                If bOK Then Return True
                Return False


            Case ".CDFX"
                Dim Currently_Encrypted_Device_txtName As String = ""
                Dim bMainDevice As Boolean


                TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceFullName(ApplicationState.ApplicationState.SharedData, ApplicationState.ApplicationState.Connections(0).ECTCommObj, PreferenceStore.ProgrammingHelpers.DevicesRootPath, False, bMainDevice, False, False, CalibrationDataSet, IsDeviceEncrypted, Currently_Encrypted_Device_txtName, devicenameAlter_txtArray)

                'Converto cdfx => binario
                Dim objCalibration As New TalvaLor.Calibration(ApplicationState.ApplicationState.CalibrationSettings, ApplicationState.ApplicationState.CurrentLanguage, DataStore.MessageKeys.MessageTable)
                ' For .CDFX files, ClassifyCalibrationFile supplies type 1.
                objCalibration.requested_Calibration_Type = intCalibrationType
                objCalibration.ECTCommObj = ApplicationState.ApplicationState.Connections(0).ECTCommObj
                objCalibration.Base.Devicename = Currently_Encrypted_Device_txtName
                objCalibration.Base.IndirizzoAssolutoInizioTabSelezionata = New CalneZa.AddressS
                objCalibration.Base.TabelType = 0
                ' The encryption flag set by the device lookup above is copied onto the
                ' calibration object before the CDFX file is read.
                objCalibration.Base.CurrentDeviceIsEncrypted = IsDeviceEncrypted


                ' The binary is written only when ReadCdfx succeeds. It is the object's
                ' Tabella_array_0based, written as-is to the temporary path.
                If Not objCalibration.ReadCdfx(False, False, AppResources.WindowRegistry.Forms.frmMDI, "All", 0, CalibrationDataSet, txtCalibrationFile) Then
                    Return False
                End If


                Try
                    System.IO.File.WriteAllBytes(txtTempBinFile, objCalibration.Tabella_array_0based)
                Catch ex As Exception
                    Return False
                End Try
                Return True

            Case Else


                ' Files in ASCII or XML form are converted to a base-0 binary. On failure, message
                ' 208 is shown and False is returned.
                If CalneZa.ECTCalibrationMethods.CalibrationASCIIFormatOrXML(txtCalibrationFile) Then
                    'L'originale è asci
                    'Converto b0 => binario
                    If Not CalneZa.ECTCalibrationMethods.ConvertiTabellaInBinarioBase0(txtCalibrationFile, txtTempBinFile) Then
                        MessageDisplay.MessageDisplay.ShowMessage(AppResources.WindowRegistry.Forms.frmMDI, DataStore.MessageKeys.LanguageTable, DataStore.MessageKeys.MessageTable, ApplicationState.ApplicationState.CurrentLanguage, MsgBoxStyle.OkOnly, 208, Nothing)

                        Return False
                    End If
                End If

        End Select
        Return True

    End Function

    ''' <summary>
    ''' Converts an S-record file into a binary covering one resolved memory range. Passing format +
    ''' 1 turns the 0-based format back into a 1-based area index, so a row without a format selects
    ''' area 1. The file size passed is 0, so only max-size ranges are offered. Failures show
    ''' message 225 or 226; a cancelled picker fails silently.
    ''' </summary>
    Private Function CheckFileWithSRecord(ByVal txtSRecordFile As String, ByVal txtTempBinFile As String, ByVal intDeviceIndex As Integer, ByVal intCalibrationType As Integer, ByVal intCalibrationFormat As Integer) As Boolean
        Dim intFileSize As Integer = 0

        Dim arrBinary() As Byte = {}

        Dim txtErrorMessage As String = ""
        Dim startAddress As ULong
        Dim endAddress As ULong
        Dim FillByte As Byte
        Dim skip_crcMatrix_check As Boolean
        Dim iBaseAddress As Integer

        If ResolveSRecordAddressRange(intDeviceIndex, intCalibrationType, (intCalibrationFormat + 1), iBaseAddress, intFileSize, startAddress, endAddress, FillByte, skip_crcMatrix_check) Then
            Dim intResult As Integer = 0
            intResult = CalneZa.ECTCalibrationMethods.ConvertiDaSrecord(txtSRecordFile, arrBinary, txtErrorMessage, startAddress, endAddress)
            ' A non-zero converter result means the conversion failed; its error text is passed to
            ' message 225.
            If intResult <> 0 Then
                Dim Message() As String = {txtErrorMessage}
                MessageDisplay.MessageDisplay.ShowMessage(AppResources.WindowRegistry.Forms.frmMDI, DataStore.MessageKeys.LanguageTable, DataStore.MessageKeys.MessageTable, ApplicationState.ApplicationState.CurrentLanguage, MsgBoxStyle.Critical, 225, Message)
                Return False
            End If
        Else
            ' A range that could not be resolved shows message 226 unless the user cancelled the
            ' picker, which returns False quietly.
            If Not skip_crcMatrix_check Then
                Dim message2() As String = {txtErrorMessage}
                MessageDisplay.MessageDisplay.ShowMessage(AppResources.WindowRegistry.Forms.frmMDI, DataStore.MessageKeys.LanguageTable, DataStore.MessageKeys.MessageTable, ApplicationState.ApplicationState.CurrentLanguage, MsgBoxStyle.Critical, 226, message2)
            End If

            Return False


        End If

        Try
            ' A failed write also shows message 225, with an empty detail text.
            System.IO.File.WriteAllBytes(txtTempBinFile, arrBinary)
        Catch ex As Exception
            Dim message() As String = {""}
            MessageDisplay.MessageDisplay.ShowMessage(AppResources.WindowRegistry.Forms.frmMDI, DataStore.MessageKeys.LanguageTable, DataStore.MessageKeys.MessageTable, ApplicationState.ApplicationState.CurrentLanguage, MsgBoxStyle.Critical, 225, message)
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Finds the S-record start address, end address and fill byte for a calibration type from the
    ''' device's MemoryMap table. It returns True only when exactly one range results or the user
    ''' picks one. userCancelled is set only when the picker is dismissed; zero matching areas, such
    ''' as an intAreaIndex beyond the row count, return False with it unset.
    ''' </summary>
    Public Function ResolveSRecordAddressRange(ByVal intDeviceIndex As Integer, ByVal intCalibrationType As Integer, ByVal intAreaIndex As Integer, ByRef intSelectedAreaID As Integer, ByVal intFileSize As Integer, ByRef startAddress As ULong, ByRef endAddress As ULong, ByRef fillByte As Byte, ByRef userCancelled As Boolean) As Boolean

        Dim bResult As Boolean
        Dim RecordSet As New System.Data.DataSet
        Dim txtCurDev_FullPath As String = ApplicationState.ApplicationState.SharedData.GetDevice_PathAndCompleteName(intDeviceIndex)

        Dim bDeviceFlag1, bDeviceFlag2, bDeviceFlag3, bDeviceFlag4, bDeviceFlag5 As Boolean
        Dim bytDeviceValue1, bytDeviceValue2 As Byte

        ' All further work depends on reading the device macro file into RecordSet; if that read
        ' fails, the function returns False.
        If ApplicationState.ApplicationState.SharedData.MyReadXML_device_MACRO(AppResources.WindowRegistry.Forms.frmMDI, ApplicationState.ApplicationState.RemoteDeviceInterface, ApplicationState.ApplicationState.AlterDevice, RecordSet, intDeviceIndex, bDeviceFlag1, 0, bDeviceFlag2, bDeviceFlag3, bytDeviceValue1, bytDeviceValue2, True, bDeviceFlag4, bDeviceFlag5, False) Then

            Dim curr_devicename_txtArray As String = ""

            Dim bMainDevice As Boolean
            TalvaLor.DeviceProperties.GetMainDevicePropertiesByDeviceFullName(ApplicationState.ApplicationState.SharedData, ApplicationState.ApplicationState.Connections(0).ECTCommObj, PreferenceStore.ProgrammingHelpers.DevicesRootPath, False, bMainDevice, False, False, CalibrationDataSet, IsDeviceEncrypted, curr_devicename_txtArray, txtCurDev_FullPath)

            Dim objDataTable As System.Data.DataTable
            objDataTable = RecordSet.Tables("MemoryMap")
            Dim objDataRows As System.Data.DataRow()
            ' Str puts a leading space before non-negative numbers; Trim removes it so the filter
            ' reads "CalibrationType = 1".
            objDataRows = objDataTable.Select("CalibrationType = " & Trim(Str(intCalibrationType)))



            Dim srecordAreaList As New System.Collections.Generic.List(Of SRecordRange)
            Dim srecordArea As SRecordRange
            Dim i As Integer = 0
            Dim j As Integer = 0



            ' With no matching rows or any missing S-record column there is no range, so the
            ' function jumps to cleanup and returns False.
            If objDataRows.Length = 0 Or objDataTable.Columns.Contains("SRecordStartAddress") = False Or objDataTable.Columns.Contains("SRecordMaxSize") = False Or objDataTable.Columns.Contains("SRecordFill") = False Then
                GoTo end_and_exit
            End If

            Dim asour As CalneZa.AddressS
            Dim sur_maxSize As ULong

            For i = 0 To objDataRows.Length - 1
                ' An area index of 0 or less accepts every matching row; otherwise only the row at
                ' that 1-based position is used.
                If (intAreaIndex <= 0) Or (intAreaIndex = (i + 1)) Then


                    asour = ApplicationState.ApplicationState.Connections(0).ECTCommObj.Get_XA_AMMStartAddress(AddressSourceType.FromMemoryMap, curr_devicename_txtArray, objDataRows(i), "SRecordStartAddress")
                    Dim sur_maxSize_txt As String = CalneZa.StringModule.StringaNonNull(objDataRows(i), "SRecordMaxSize")
                    Dim sur_fill_txt As String = CalneZa.StringModule.StringaNonNull(objDataRows(i), "SRecordFill")
                    If asour.IsOK And sur_maxSize_txt <> "" And sur_fill_txt <> "" Then
                        startAddress = asour.ReadOnlyAddressValue()
                        sur_maxSize = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(sur_maxSize_txt, False)
                        If startAddress >= 0 And sur_maxSize > 0 Then
                            ' The end address is inclusive: start 0x8000 with size 0x1000 gives
                            ' end 0x8FFF.
                            endAddress = startAddress + (sur_maxSize - 1)
                            srecordArea = Nothing
                            srecordArea.Index = (i + 1)
                            srecordArea.StartAddress = startAddress
                            srecordArea.EndAddress = endAddress
                            ' The fill byte stays as text here and is parsed only for the range
                            ' that is finally chosen.
                            srecordArea.FillByte = sur_fill_txt
                            srecordArea.Source = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_MAXSIZE", Nothing)
                            j = j + 1
                            srecordAreaList.Add(srecordArea)

                            ' A positive file size that differs from the area's maximum adds a
                            ' second candidate, ending at start + size - 1. The sizes are compared
                            ' as Decimal so that the Integer and ULong values meet on one type.
                            If intFileSize > 0 And CDec(intFileSize) <> CDec(sur_maxSize) Then
                                endAddress = startAddress + (intFileSize - 1)
                                srecordArea = Nothing
                                srecordArea.Index = (i + 1)
                                srecordArea.StartAddress = startAddress
                                srecordArea.EndAddress = endAddress
                                srecordArea.FillByte = sur_fill_txt
                                srecordArea.Source = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE_FILESIZE", Nothing)
                                j = j + 1
                                srecordAreaList.Add(srecordArea)
                            End If

                        Else
                            ' A row with an unusable address or a non-positive size aborts the
                            ' whole search instead of being skipped.
                            GoTo end_and_exit
                        End If
                    Else
                        GoTo end_and_exit
                    End If

                End If
            Next

            ' A single candidate is used directly, without asking the user.
            If srecordAreaList.Count = 1 Then
                'Modifico la base
                intSelectedAreaID = srecordAreaList.Item(0).Index
                startAddress = srecordAreaList.Item(0).StartAddress
                endAddress = srecordAreaList.Item(0).EndAddress

                fillByte = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(srecordAreaList.Item(0).FillByte, False)
                bResult = True
            ElseIf srecordAreaList.Count() > 1 Then

                Dim objForm As New CalneZa.frmListaStringhePlain
                Call CalneZa.EvneZa.Carico_lingua_form(DataStore.MessageKeys.LanguageTable, ApplicationState.ApplicationState.CurrentLanguage, objForm, "frmListaStringhePlain", False)

                'recupero richiesta di calibrazione
                objForm.SearchVisible = False
                ' My_Record is cleared before the dialog is shown, so Nothing afterwards means the
                ' user closed it without choosing.
                objForm.My_MultiSelectFlag = False
                objForm.My_RecordsCount = 0
                objForm.My_Record = Nothing
                objForm.My_List = New System.Data.DataTable
                objForm.My_Rowfilter = ""

                objForm.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("ID", CalneZa.CommonModuleAC.TyDataColumn.IntType, Nothing))
                objForm.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Start", CalneZa.CommonModuleAC.TyDataColumn.StringType, Nothing))
                objForm.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("End", CalneZa.CommonModuleAC.TyDataColumn.StringType, Nothing))
                objForm.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("Source", CalneZa.CommonModuleAC.TyDataColumn.StringType, Nothing))
                objForm.My_List.Columns.Add(CalneZa.CommonModuleAC.AggiungiCampo("FillByte", CalneZa.CommonModuleAC.TyDataColumn.StringType, Nothing))

                objForm.Text = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_TITLE", Nothing)

                For iPrm As Integer = 0 To srecordAreaList.Count - 1
                    Dim rwDati1 As System.Data.DataRow
                    rwDati1 = objForm.My_List.NewRow()
                    rwDati1("ID") = srecordAreaList.Item(iPrm).Index
                    ' Addresses are shown as hex text, for example 32768 as "0x8000", and parsed
                    ' back from that text after the user's choice.
                    rwDati1("Start") = "0x" & Hex(srecordAreaList.Item(iPrm).StartAddress)
                    rwDati1("End") = "0x" & Hex(srecordAreaList.Item(iPrm).EndAddress)
                    rwDati1("FillByte") = srecordAreaList.Item(iPrm).FillByte
                    rwDati1("Source") = srecordAreaList.Item(iPrm).Source
                    objForm.My_List.Rows.Add(rwDati1)
                Next


                ' This is a 4-by-2 table of column key and caption. FillByte is in the row data
                ' but is not named here.
                objForm.My_ColumnNamesToShowInTheVariableList = New String(3, 1) {}

                objForm.My_ColumnNamesToShowInTheVariableList(0, 0) = "ID"
                objForm.My_ColumnNamesToShowInTheVariableList(0, 1) = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ID", Nothing)
                objForm.My_ColumnNamesToShowInTheVariableList(1, 0) = "Start"
                objForm.My_ColumnNamesToShowInTheVariableList(1, 1) = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_STARTADDRESS", Nothing)
                objForm.My_ColumnNamesToShowInTheVariableList(2, 0) = "End"
                objForm.My_ColumnNamesToShowInTheVariableList(2, 1) = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ENDADDRESS", Nothing)
                objForm.My_ColumnNamesToShowInTheVariableList(3, 0) = "Source"
                objForm.My_ColumnNamesToShowInTheVariableList(3, 1) = DeviceGridUtilities.GridHelpers.GetMainMenuItem("frmListaIndirizziAreaSrecord", "SRECORDLIST_ADDRESSSOURCE", Nothing)

                'riempie tutta la lista e la mostra
                objForm.CaricaValori()

                ' The global modal flag is saved and restored around the dialog, so a dialog
                ' opened from inside another modal one leaves the earlier value in place.
                Dim _bExco As Boolean = ApplicationState.ApplicationState.IsModalDialogOpen
                ApplicationState.ApplicationState.IsModalDialogOpen = True
                objForm.ShowDialog(AppResources.WindowRegistry.Forms.frmMDI)
                ApplicationState.ApplicationState.IsModalDialogOpen = _bExco
                If objForm.My_Record Is Nothing Then
                    'utente ha fatto escape
                    userCancelled = True
                    bResult = False
                    objForm.Dispose()
                Else
                    intSelectedAreaID = CInt(Val(objForm.My_Record(0).Item("ID")))
                    startAddress = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CStr(objForm.My_Record(0).Item("Start")), False)
                    endAddress = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CStr(objForm.My_Record(0).Item("End")), False)
                    fillByte = CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CStr(objForm.My_Record(0).Item("FillByte")), False)
                    bResult = True
                    objForm.Dispose()
                End If
            End If

        End If
' Every early exit arrives here, so RecordSet is always disposed; bResult is still False unless a
' range was set.
end_and_exit:

        RecordSet.Dispose()

        Return bResult
    End Function

    ''' <summary>
    ''' Maps a calibration file's extension, in any letter case, to a calibration type: .TAB, .TABX
    ''' and .CDFX give 1, .LRN and .LRNX give 2, .ECF and .ECFX give 3. An unknown extension clears
    ''' bKnownFormat and leaves intCalibrationType at the caller's value.
    ''' </summary>
    Public Sub ClassifyCalibrationFile(ByVal txtFile As String, ByRef bKnownFormat As Boolean, ByRef intCalibrationType As Integer)
        Dim txtExtension As String = UCase(IO.Path.GetExtension(txtFile))
        Select Case txtExtension
            Case ".TAB", ".TABX", ".CDFX"
                bKnownFormat = True
                intCalibrationType = 1
            Case ".ECF", ".ECFX"
                bKnownFormat = True
                intCalibrationType = 3
            Case ".LRN", ".LRNX"
                bKnownFormat = True
                intCalibrationType = 2

            Case Else
                bKnownFormat = False
        End Select
    End Sub


    ''' <summary>
    ''' One candidate S-record range. Index is the 1-based position of its row among the matching
    ''' MemoryMap rows, both addresses are inclusive, FillByte is unparsed text, and Source is the
    ''' caption telling whether the end came from the maximum size or from the file size.
    ''' </summary>
    Public Structure SRecordRange
        Dim Index As Integer
        Dim StartAddress As ULong
        Dim EndAddress As ULong
        Dim FillByte As String
        Dim Source As String
    End Structure


End Module
End Namespace
