Imports System.IO

Namespace DorroLio

    ''' <summary>
    ''' One device of the device list, read from its file (DeviceDataSet), and written back by
    ''' SimpleDeviceDatabaseSave.
    ''' </summary>
    Public Class ECTDevice
        Implements IDisposable

        Private ReadOnly _sharedVars As IxdeLioSharedVariablesClass
        Public ReadOnly DeviceIndex As Integer
        Public DeviceFileName As String = ""
        Public DeviceDataSet As DataSet
        Public Loaded As Boolean
        Public Description As String = ""
        Public ElfName As String = ""
        Private _encrypted As Boolean

        ''' <summary>Reads device deviceIndex of the list; Loaded tells whether the read succeeded.</summary>
        Public Sub New(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal loadInBackground As Boolean, ByVal deviceIndex As Integer)
            _sharedVars = sharedVars
            Me.DeviceIndex = deviceIndex
            Dim list As EvmeLor = sharedVars.ECTDevicesXMLClassObj
            If deviceIndex < 0 OrElse deviceIndex >= list.deviceListDataSet.Tables("Devices").Rows.Count Then Return
            DeviceFileName = list.CleanMultiDeviceSuffix(list.GetDevice_PathAndCompleteName(deviceIndex))
            Dim isLocked, checksumExists, checksumResult, protectedWithPassword As Boolean
            Dim message As String = ""
            DeviceDataSet = New DataSet
            Loaded = list.MyRead_DEVICE_MACRO(sharedVars.MyRemotableDatabaseManagementInterfaceObj, sharedVars.MyRemotable32AgentInterfaceObj, sharedVars.MyAlterParameter, DeviceDataSet, DeviceFileName, isLocked, checksumExists, checksumResult, message, False, _encrypted, protectedWithPassword, False, False) AndAlso DeviceDataSet IsNot Nothing
        End Sub

        ''' <summary>The description (TabCan) and the ELF name (ELFData) of the device read.</summary>
        Public Sub GetDevicePropertiesMACRO()
            If DeviceDataSet.Tables.Contains("TabCan") AndAlso DeviceDataSet.Tables("TabCan").Rows.Count > 0 Then Description = CalneZa.StringModule.StringaNonNull(DeviceDataSet.Tables("TabCan").Rows(0), "Descrizione")
            If DeviceDataSet.Tables.Contains("ELFData") AndAlso DeviceDataSet.Tables("ELFData").Rows.Count > 0 Then ElfName = CalneZa.StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName")
        End Sub

        ''' <summary>
        ''' False when an open curve, map or cuboid uses a shared axis that is not open; messages
        ''' gets one line for each such axis.
        ''' </summary>
        Public Function CheckIfThereAreOpenCalibrationVariablesButClosedVariablesInMemorymap(ByVal messages As List(Of String)) As Boolean
            For Each tableName As String In {"CalibrationCurves", "CalibrationMaps", "CalibrationCuboids"}
                If Not DeviceDataSet.Tables.Contains(tableName) OrElse Not DeviceDataSet.Tables(tableName).Columns.Contains("Open") Then Continue For
                For Each opened As DataRow In DeviceDataSet.Tables(tableName).Select("Open = true")
                    For Each axisColumn As String In {"BreakPoint1_FactoryName", "BreakPoint2_FactoryName"}
                        If Not DeviceDataSet.Tables(tableName).Columns.Contains(axisColumn) Then Continue For
                        Dim axis As String = CalneZa.StringModule.StringaNonNull(opened, axisColumn)
                        If axis = "" OrElse Not DeviceDataSet.Tables.Contains("CalibrationSharedAxes") Then Continue For
                        If DeviceDataSet.Tables("CalibrationSharedAxes").Select("FactoryName='" & axis.Replace("'", "''") & "' AND Open = true").Length = 0 Then
                            messages.Add(CalneZa.StringModule.StringaNonNull(opened, "FactoryName") & ": " & axis)
                        End If
                    Next
                Next
            Next
            Return messages.Count = 0
        End Function

        ''' <summary>
        ''' Writes DeviceDataSet back to the file it was read from (an encrypted one is not written): an
        ''' ELF device's source X.ELF.XML is written and the device's X.XML left in place.
        ''' </summary>
        Public Function SimpleDeviceDatabaseSave(ByVal showMessages As Boolean, ByVal translationsAreCollapsed As Boolean) As Boolean
            Dim isLocked As Boolean
            Return _sharedVars.ECTDevicesXMLClassObj.MyWrite_DEVICE_MACRO_DIRECT(_sharedVars.MyRemotableDatabaseManagementInterfaceObj, DeviceDataSet, DeviceFileName, _encrypted, isLocked, "", False, "", False, False)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If DeviceDataSet IsNot Nothing Then DeviceDataSet.Dispose()
            DeviceDataSet = Nothing
        End Sub
    End Class

    ''' <summary>A descriptor (a file of calibration and channel tables) added to a device.</summary>
    Public Class ECTDescriptor
        Implements IDisposable

        Private ReadOnly _device As ECTDevice

        Public Sub New(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal device As ECTDevice)
            _device = device
        End Sub

        ''' <summary>
        ''' Adds the rows of the descriptor file's tables to the device's tables of the same name
        ''' (a row whose FactoryName the device already has replaces it). False when the file can't be read.
        ''' </summary>
        Public Function ImportaDescrittore(ByVal device As ECTDevice, ByVal elf As IxdeLio.ElfClass, ByVal descriptorFile As String, ByVal showMessages As Boolean) As Boolean
            Return ImportaDescrittore(device.DeviceDataSet, descriptorFile)
        End Function

        ''' <summary>The same for the data set of a device open in the device editor.</summary>
        Public Shared Function ImportaDescrittore(ByVal dati As DataSet, ByVal descriptorFile As String) As Boolean
            Dim descriptor As New DataSet
            Try
                descriptor.ReadXml(descriptorFile)
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint(ex.Message)
                Return False
            End Try
            For Each table As DataTable In descriptor.Tables
                If Not dati.Tables.Contains(table.TableName) Then
                    dati.Merge(table, False, MissingSchemaAction.Add)
                    Continue For
                End If
                ' The values go into the device's columns of the same names, as the device types them.
                Dim target As DataTable = dati.Tables(table.TableName)
                For Each row As DataRow In table.Rows
                    If table.Columns.Contains("FactoryName") AndAlso target.Columns.Contains("FactoryName") Then
                        For Each old As DataRow In target.Select("FactoryName='" & CalneZa.StringModule.StringaNonNull(row, "FactoryName").Replace("'", "''") & "'")
                            target.Rows.Remove(old)
                        Next
                    End If
                    Dim added As DataRow = target.NewRow()
                    For Each column As DataColumn In table.Columns
                        If target.Columns.Contains(column.ColumnName) AndAlso Not IsDBNull(row(column)) Then added(column.ColumnName) = row(column)
                    Next
                    target.Rows.Add(added)
                Next
            Next
            descriptor.Dispose()
            Return True
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ''' <summary>Duplicate names of groups found by CheckIfSubGroupsNamesAreUnique.</summary>
    Public Class IncompatibleDuplicateSubGroupIDClass
        Public Name As String
        Public GroupIDs As New List(Of String)
    End Class

    ''' <summary>The checks a device goes through before use and before its ASAP2 export.</summary>
    Public Module ECTDeviceValidationModule

        Private ReadOnly VariableTables As String() = {"Channels", "CalibrationValues", "CalibrationCurves", "CalibrationMaps", "CalibrationSharedAxes", "CalibrationCuboids", "CalibrationLimits"}

        ''' <summary>
        ''' Checks the device's variables: each has a name unique in its table and an address that
        ''' reads as a number, and the scaling and group it names exist. The result is written into
        ''' the device's ValidationResult and the device saved. An ELF device (ELFData's ELFName) has its
        ''' ELF (ELF folder beside the device's folder) read through elf (readElfOk) and each variable's
        ''' address checked against it. displayError shows the faults found.
        ''' </summary>
        Public Function SimpleDatabaseValidation(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal device As ECTDevice, ByVal elf As IxdeLio.ElfClass, ByRef displayError As Boolean, ByRef deviceToReload As Boolean, ByRef readElfOk As Boolean) As Boolean
            Dim faults As New List(Of String)
            Dim data As DataSet = device.DeviceDataSet
            Dim elfName As String = If(data.Tables.Contains("ELFData") AndAlso data.Tables("ELFData").Rows.Count > 0, CalneZa.StringModule.StringaNonNull(data.Tables("ELFData").Rows(0), "ELFName"), "")
            If elfName <> "" AndAlso elf IsNot Nothing Then
                Dim elfFile As String = Path.Combine(Path.GetDirectoryName(Path.GetDirectoryName(CalneZa.ProcessAndWindowModule.LocalProgramPath(device.DeviceFileName))), "ELF", elfName & ".ELF")
                Dim prefixes As List(Of String) = CalneZa.StringModule.StringaNonNull(data.Tables("ELFData").Rows(0), "ExcludedPrefixes").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).ToList()
                readElfOk = elf.LoadElfForValidation(True, elfFile, prefixes, False, New List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange), False, "", 0, "", 0)
                If readElfOk Then CheckAddressesAgainstElf(data, elf, faults, False) Else faults.Add(elfFile)
            End If
            Dim scalings As DataTable = If(data.Tables.Contains("CalibrationScalings"), data.Tables("CalibrationScalings"), Nothing)
            Dim groups As DataTable = If(data.Tables.Contains("Groups"), data.Tables("Groups"), Nothing)
            For Each tableName As String In VariableTables
                If Not data.Tables.Contains(tableName) Then Continue For
                Dim table As DataTable = data.Tables(tableName)
                Dim names As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each row As DataRow In table.Rows
                    Dim name As String = If(table.Columns.Contains("FactoryName"), CalneZa.StringModule.StringaNonNull(row, "FactoryName"), "")
                    If name = "" Then
                        faults.Add(tableName & ": a variable without name")
                        Continue For
                    End If
                    If Not names.Add(name) Then faults.Add(tableName & ": " & name & " twice")
                    If table.Columns.Contains("Address") Then
                        Dim address As String = CalneZa.StringModule.StringaNonNull(row, "Address")
                        If Not (CalneZa.StringModule.ValidEsa0x(address) OrElse IsNumeric(address)) Then faults.Add(tableName & ": " & name & " address")
                    End If
                    For Each scalingColumn As String In {"Channel_ScalingID", "Var_ScalingID"}
                        If table.Columns.Contains(scalingColumn) AndAlso CalneZa.StringModule.StringaNonNull(row, scalingColumn) <> "" Then
                            If scalings Is Nothing OrElse scalings.Select("ID='" & CalneZa.StringModule.StringaNonNull(row, scalingColumn).Replace("'", "''") & "'").Length = 0 Then faults.Add(tableName & ": " & name & " scaling " & CalneZa.StringModule.StringaNonNull(row, scalingColumn))
                        End If
                    Next
                    If table.Columns.Contains("GroupID") AndAlso CalneZa.StringModule.StringaNonNull(row, "GroupID") <> "" Then
                        If groups Is Nothing OrElse groups.Select("ID='" & CalneZa.StringModule.StringaNonNull(row, "GroupID").Replace("'", "''") & "'").Length = 0 Then faults.Add(tableName & ": " & name & " group " & CalneZa.StringModule.StringaNonNull(row, "GroupID"))
                    End If
                Next
            Next
            Dim result As Boolean = faults.Count = 0
            If data.Tables.Contains("ValidationResult") Then
                Dim validation As DataTable = data.Tables("ValidationResult")
                If validation.Rows.Count = 0 Then validation.Rows.Add(validation.NewRow())
                If validation.Columns.Contains("OverallValidationResult") Then validation.Rows(0)("OverallValidationResult") = result
                device.SimpleDeviceDatabaseSave(False, sharedVars.extern_TraslationsAreCollapsed)
            End If
            If displayError AndAlso Not result AndAlso Not sharedVars.SlaveMode Then
                MsgBox(String.Join(vbCrLf, faults), MsgBoxStyle.Exclamation, device.DeviceFileName)
            End If
            Return result
        End Function

        ''' <summary>
        ''' A fault for each variable whose name the ELF does not hold or whose address differs from its ELF
        ''' variable's; with correct the ELF's address is written into the variable.
        ''' </summary>
        Public Sub CheckAddressesAgainstElf(ByVal data As DataSet, ByVal elf As IxdeLio.ElfClass, ByVal faults As List(Of String), ByVal correct As Boolean)
            For Each tableName As String In VariableTables
                If Not data.Tables.Contains(tableName) OrElse Not data.Tables(tableName).Columns.Contains("Address") OrElse Not data.Tables(tableName).Columns.Contains("FactoryName") Then Continue For
                For Each row As DataRow In data.Tables(tableName).Rows
                    Dim name As String = CalneZa.StringModule.StringaNonNull(row, "FactoryName")
                    If name = "" Then Continue For
                    If Not elf.VariableMap.ContainsKey(name) Then
                        faults.Add(tableName & ": " & name & " not in the ELF")
                        Continue For
                    End If
                    Dim elfAddress As Long = elf.ListaVariabiliElfOriginale(elf.VariableMap(name)).DaDll.Address
                    Dim address As String = CalneZa.StringModule.StringaNonNull(row, "Address")
                    If CLng(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(address, False)) = elfAddress Then Continue For
                    faults.Add(tableName & ": " & name & " address " & address & ", in the ELF 0x" & CalneZa.StringModule.FixedSizeAddressHex(CULng(elfAddress), 4))
                    If correct Then row("Address") = "0x" & CalneZa.StringModule.FixedSizeAddressHex(CULng(elfAddress), 4)
                Next
            Next
        End Sub

        ''' <summary>False when two groups have the same name in language languageIndex; the list gets each such name.</summary>
        Public Function CheckIfSubGroupsNamesAreUnique(ByVal languageIndex As Integer, ByVal device As ECTDevice, ByVal duplicates As List(Of IncompatibleDuplicateSubGroupIDClass)) As Boolean
            If Not device.DeviceDataSet.Tables.Contains("Groups") Then Return True
            Dim groups As DataTable = device.DeviceDataSet.Tables("Groups")
            Dim column As String = "VarNameL" & languageIndex
            If Not groups.Columns.Contains(column) Then Return True
            For Each sameName In groups.Rows.Cast(Of DataRow)().GroupBy(Function(r) CalneZa.StringModule.StringaNonNull(r, column).ToUpper()).Where(Function(g) g.Count() > 1)
                Dim duplicate As New IncompatibleDuplicateSubGroupIDClass With {.Name = sameName.Key}
                For Each row As DataRow In sameName
                    duplicate.GroupIDs.Add(CalneZa.StringModule.StringaNonNull(row, "ID"))
                Next
                duplicates.Add(duplicate)
            Next
            Return duplicates.Count = 0
        End Function

        ''' <summary>
        ''' True when every exportable variable has, in column, a name an ASAP2 identifier can be
        ''' (letters, digits, _ . [ ], not starting with a digit).
        ''' </summary>
        Public Function CheckIfAllAsap2ExportableVariablesHaveValidNames(ByVal device As ECTDevice, ByVal column As String) As Boolean
            For Each tableName As String In VariableTables
                If Not device.DeviceDataSet.Tables.Contains(tableName) Then Continue For
                Dim table As DataTable = device.DeviceDataSet.Tables(tableName)
                If Not table.Columns.Contains(column) Then Continue For
                For Each row As DataRow In table.Rows
                    If table.Columns.Contains("Exportable") AndAlso Not (TypeOf row("Exportable") Is Boolean AndAlso CBool(row("Exportable"))) Then Continue For
                    If Not System.Text.RegularExpressions.Regex.IsMatch(CalneZa.StringModule.StringaNonNull(row, column), "^[A-Za-z_][A-Za-z0-9_.\[\]]*$") Then Return False
                Next
            Next
            Return True
        End Function

    End Module

    ''' <summary>Dialogs and menu texts of the device programs, in the language chosen.</summary>
    Public Module IxdeLioSharedFunctionsModule

        ''' <summary>Message ID of the program's MsgBox table; dialogIsActive is set while it shows.</summary>
        Public Function Filtered_Gestione_MsgBox(ByVal owner As Form, ByRef dialogIsActive As Boolean, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal tipo As MsgBoxStyle, ByVal ID As Short, Optional ByVal Arg() As String = Nothing) As MsgBoxResult
            Dim previous As Boolean = dialogIsActive
            dialogIsActive = True
            Filtered_Gestione_MsgBox = CalneZa.FormAndControlModule.Gestione_MsgBox(owner, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, tipo, ID, Arg)
            dialogIsActive = previous
        End Function

        Public Function Filtered_Gestione_InputBox(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal ApplicationMenu As DataSet, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal ID As Short, ByVal Arg() As String, ByVal defo As String, ByVal goodkey As String, Optional ByRef cancelInOut As Boolean = False, Optional ByVal parolaMode As Boolean = False) As String
            Dim previous As Boolean = sharedVars.extern_DialogIsActive
            sharedVars.extern_DialogIsActive = True
            Filtered_Gestione_InputBox = Trim(CalneZa.FormAndControlModule.Gestione_InputBox(sharedVars.CurrentForm, My.Application.Info.Title, ApplicationMenu, CommonMenu, LinguaSel, ID, Arg, defo, goodkey, cancelInOut, parolaMode))
            sharedVars.extern_DialogIsActive = previous
        End Function

        ''' <summary>Text VOCE of table TABELLA of the program's menu file.</summary>
        Public Function VoceDiDatabaseMenu(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal TABELLA As String, ByVal VOCE As String, Optional ByVal arg() As String = Nothing) As String
            Return CalneZa.EvneZa.VoceDiDatabaseMenu(sharedVars.ApplicationMenu, TABELLA, VOCE, sharedVars.Extern_LinguaSel, arg)
        End Function

        ''' <summary>The title of a file dialog (table CmdOpenFile), IDDefault when ID has none.</summary>
        Public Function Determina_titolo_filedialog(ByVal sharedVars As IxdeLioSharedVariablesClass, ByVal ID As String, ByVal IDDefault As String) As String
            Return CalneZa.EvneZa.GetMenuItem(sharedVars.ApplicationMenu, "CmdOpenFile", sharedVars.Extern_LinguaSel, ID, IDDefault, Nothing, False)
        End Function

    End Module

    Public Module IxdeLioSharedEnumsModule
        ''' <summary>The device editor's exit codes, which the device list reads.</summary>
        Public Enum IxdeLioExitCode
            Ok = 0
            DeviceNotFound = 1
            Closed = 2
            ReloadList = 10
        End Enum
    End Module

    Public Module ECTDeviceUILanguageManager
        ''' <summary>Table tableName of a menu file as ID → text in language LinguaSel.</summary>
        Public Function MenuTableCurrentLanguageAsDictionary(ByVal menu As DataSet, ByVal tableName As String, ByVal LinguaSel As String) As Dictionary(Of String, String)
            Dim texts As New Dictionary(Of String, String)
            If menu.Tables.Contains(tableName) AndAlso menu.Tables(tableName).Columns.Contains(LinguaSel) Then
                For Each row As DataRow In menu.Tables(tableName).Rows
                    texts(CalneZa.StringModule.StringaNonNull(row, "ID")) = CalneZa.StringModule.StringaNonNull(row, LinguaSel)
                Next
            End If
            Return texts
        End Function
    End Module

    ''' <summary>Tells the other tools that the device files changed, through their message windows.</summary>
    Public Module ECTDeviceChangeNotification

        Private Sub SendTo(ByVal windowName As String, ByVal message As Integer)
            Dim window As IntPtr = CalneZa.ProcessAndWindowModule.GetWindowHandleFromWindowName(Nothing, windowName)
            If window <> IntPtr.Zero Then CalneZa.MessageModule.SuperSendMessage(window, message, 4, 1)
        End Sub

        Public Sub ReloadRequest_To_Display()
            SendTo("ELVENO_ECTDN_DISPLAY_MSG_MANAGER", CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE)
        End Sub

        Public Sub ReloadRequest_To_Calibration()
            SendTo("ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE)
        End Sub

        Public Sub ReloadRequest_To_Memory()
            SendTo("ELVENO_ECTDN_PROGRAMMER_MSG_MANAGER", CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE)
        End Sub

        Public Sub ReloadRequest_To_Oscilloscope()
            SendTo("ELVENO_ECTDN_CHARTINGTOOL_MSG_MANAGER", CalneZa.CommonModuleAC.WM_ECTDN_RELOAD_DEVICE)
        End Sub

        Public Sub Reset_Device_List_Request_Calibration()
            SendTo("ELVENO_ECTDN_CALIBRATION_MSG_MANAGER", CalneZa.CommonModuleAC.WM_ECTDN_RESET_DEVICE_LIST)
        End Sub

    End Module

End Namespace
