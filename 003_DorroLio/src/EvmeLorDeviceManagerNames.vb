' Hands the calls of the device programs on to the members that read, write and load devices, and
' fills a SuperGrid with the device list. MacroAggiornaListaDevice builds the grid from the
' Devices table of DevicesDataSet. Its hidden first column holds each row's position in that
' table. GetIndiceDeviceCorrente, IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato and
' SearchDevice work on the grid rows afterwards. The search text can drop rows, so grid positions
' and list indexes differ, and only the hidden column links the two.
Imports System.IO
Imports CalneZa.EvneZa
Imports CalneZa.StringModule
Imports CalneZa.RegistryUtilityModule
Imports RemoteDeviceManagementInterface
Imports DevComponents.DotNetBar.SuperGrid
Namespace Global.DorroLio

' The names under which the device programs (014) call the device list: each one hands on to the
' member that does the work here; the device list's SuperGrid is filled and searched here.
Partial Public Class EvmeLor

    ''' <summary>
    ''' Returns the same DataSet as DevicesDataSet, under the name the device programs use.
    ''' </summary>
    Public ReadOnly Property deviceListDataSet As DataSet
        Get
            Return DevicesDataSet
        End Get
    End Property

    Public Function LoadDeviceListDataTableFromFileAndAddMultiDevice(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal agent As GallaNor.RemotableCOMMInterface, ByVal AlterParameter As AlterDeviceEnum, ByVal ApplicationID As String, ByVal msg_allowed As Boolean, ByVal OnlyExistingXML As Boolean, ByVal OscilloscopeEnabled As Boolean) As DataTable
        ' Reloads the whole list on every call before returning its Devices table.
        LoadDeviceList(Nothing, MyRemotableInterface, AlterParameter, ApplicationID, msg_allowed, OnlyExistingXML, OscilloscopeEnabled)
        Return DevicesDataSet.Tables("Devices")
    End Function

    Public Sub GetDevice_IsEncrypted(ByVal IndiceDevice As Integer, ByRef DeviceIsEncrypted As Boolean, ByRef DICP As Boolean)
        GetDeviceIsEncrypted(IndiceDevice, DeviceIsEncrypted, DICP)
    End Sub

    Public Sub SetdatabaseIsEncrypted(ByVal IndiceDevice As Integer, ByVal DeviceIsEncrypted As Boolean, ByVal DICP As Boolean)
        SetDeviceIsEncrypted(IndiceDevice, DeviceIsEncrypted, DICP)
    End Sub

    ''' <summary>
    ''' Reads a device file. IsLocked, the checksum and the encryption flags come back as the read
    ''' gives them; aptu reads past the cache (and asks for the password of a protected file).
    ''' </summary>
    Public Function MyRead_DEVICE_MACRO(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal agent As GallaNor.RemotableCOMMInterface, ByVal AlterParameter As AlterDeviceEnum, ByRef db As DataSet, ByVal XMLFileName As String, ByRef IsLocked As Boolean, ByRef checksumexists As Boolean, ByRef checksumresult As Boolean, ByRef message As String, ByVal separator As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean, ByVal aptu As Boolean, ByVal memoflag As Boolean) As Boolean
        Dim b1, b2 As Byte
        ' separator is passed on as 1 or 0. b1 and b2 only receive two byte outputs of the read,
        ' which are dropped.
        Return MyReadXML_device_MACRO(Nothing, MyRemotableInterface, AlterParameter, db, XMLFileName, IsLocked, If(separator, 1, 0), checksumexists, checksumresult, b1, b2, memoflag, DeviceIsEncryptedFlag, DeviceIsPPFlag, aptu)
    End Function

    Public Function MyRead_GENERAL_MACRO(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal kind As Integer, ByVal AlterParameter As AlterDeviceEnum, ByRef Db As DataSet, ByVal XMLFileName As String, ByRef IsLocked As Boolean, ByRef converted As Boolean, ByRef DeviceIsEncrypted As Boolean) As Boolean
        Return MyReadXML_general(MyRemotableInterface, AlterParameter, Db, XMLFileName, IsLocked, DeviceIsEncrypted)
    End Function

    ''' <summary>Writes device IndiceDevice of the list; aptu with aptuP protects it with that password.</summary>
    Public Function MyWrite_DEVICE_MACRO(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal agent As GallaNor.RemotableCOMMInterface, ByVal db As DataSet, ByVal IndiceDevice As Integer, ByVal Verifica As Boolean, ByVal aptu As Boolean, ByVal aptuP As String, ByRef versionUpdated As Boolean, ByRef DeviceIsEncryptedFlag As Boolean, ByRef DeviceIsPPFlag As Boolean) As Boolean
        Return MyWriteXML_device(Nothing, MyRemotableInterface, db, IndiceDevice, Verifica, aptu, aptuP, DeviceIsEncryptedFlag, DeviceIsPPFlag)
    End Function

    ''' <summary>Writes db to the file FileFullPathName, which need not be in the list yet.</summary>
    Public Function MyWrite_DEVICE_MACRO_DIRECT(ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal db As DataSet, ByVal FileFullPathName As String, ByVal DeviceIsEncrypted As Boolean, ByRef IsLocked As Boolean, ByVal s1 As String, ByVal aptu As Boolean, ByVal aptuP As String, ByVal b2 As Boolean, ByVal b3 As Boolean) As Boolean
        ' The device name handed on is derived from the full path by
        ' ExtractPureDeviceNameWithoutELFName.
        Return MyWriteXML_device_DeviceFileName(Nothing, MyRemotableInterface, db, FileFullPathName, ExtractPureDeviceNameWithoutELFName(FileFullPathName), DeviceIsEncrypted, False, aptu, aptuP, False, False)
    End Function

    ''' <summary>
    ''' Reloads the list and shows it in the grid: one row a device (its list index in the hidden
    ''' DeviceIndexColumn) with the columns asked for, keeping the rows whose name or description
    ''' holds the search text.
    ''' </summary>
    Public Sub MacroAggiornaListaDevice(ByVal ApplicationID As String, ByVal grid As SuperGridControl, ByVal MyRemotableInterface As IRemoteDeviceManagementInterface, ByVal agent As GallaNor.RemotableCOMMInterface, ByVal CommonMenu As DataSet, ByVal LinguaSel As String, ByVal msg_allowed As Boolean, ByVal searchText As String, ByVal columns As List(Of String), ByVal AlterParameter As AlterDeviceEnum, ByVal cursor As Cursor, ByVal reload As Boolean, ByVal onlyExisting As Boolean, ByVal oscilloscope As Boolean, ByVal category As CalneZa.ECTConst.SoftwareCategory, ByVal version As CalneZa.VersionModule.MyVersion)
        ' The list is reread only when reload is set or nothing is loaded yet; otherwise the
        ' loaded DevicesDataSet is shown as it is.
        If reload OrElse DevicesDataSet Is Nothing Then LoadDeviceList(Nothing, MyRemotableInterface, AlterParameter, ApplicationID, msg_allowed, False, oscilloscope)
        Dim panel As GridPanel = grid.PrimaryGrid
        ' The grid is rebuilt from scratch on each call, so the column order always follows
        ' columns.
        panel.Rows.Clear()
        panel.Columns.Clear()
        ' The hidden column sits at cell 0, so requested column c goes into cell c + 1 below.
        panel.Columns.Add(New GridColumn("DeviceIndexColumn") With {.Visible = False})
        For Each name As String In columns
            Dim header As String = GetMenuItem(CommonMenu, "DeviceList", LinguaSel, name)
            ' Without a menu text, the header is the column name minus "Column";
            ' "DescriptionColumn" shows as "Description".
            panel.Columns.Add(New GridColumn(name) With {.HeaderText = If(header = "", name.Replace("Column", ""), header)})
        Next
        Dim devices As DataTable = DevicesDataSet.Tables("Devices")
        For i As Integer = 0 To devices.Rows.Count - 1
            Dim device As DataRow = devices.Rows(i)
            Dim name As String = StringaNonNull(device, "DeviceName")
            ' A device with a negative ChildrenCount and an ELF extension shows as name.extension,
            ' so "ABC" with "X1" becomes "ABC.X1". This full name is what the search and
            ' ValueColumn see.
            If CInt(device("ChildrenCount")) < 0 AndAlso StringaNonNull(device, ElfEstNameIndevices) <> "" Then name &= "." & StringaNonNull(device, ElfEstNameIndevices)
            Dim text As String = name & " " & StringaNonNull(device, "Description")
            ' The search is case-insensitive over the name and the description joined by a space.
            ' An empty search keeps every device.
            If searchText <> "" AndAlso text.IndexOf(searchText, StringComparison.OrdinalIgnoreCase) < 0 Then Continue For
            Dim row As GridRow = panel.NewRow()
            ' i is the row's position in the Devices table, not in the grid, so it stays correct
            ' when earlier devices are filtered out.
            row.Cells(0).Value = i
            For c As Integer = 0 To columns.Count - 1
                Dim value As Object
                Select Case columns(c)
                    Case "ValueColumn" : value = name
                    Case "DescriptionColumn" : value = StringaNonNull(device, "Description")
                    ' Main and Encrypted show as "*" when True and as an empty cell otherwise.
                    Case "ActiveColumn" : value = If(CBool(device("Main")), "*", "")
                    Case "EncryptionColumn" : value = If(CBool(device("Encrypted")), "*", "")
                    ' ProtocolVersion is read only when the table has that column; otherwise the
                    ' cell is empty.
                    Case "DeviceVersionColumn" : value = If(devices.Columns.Contains("ProtocolVersion"), StringaNonNull(device, "ProtocolVersion"), "")
                    Case "ToECU_IDAppColumn" : value = StringaNonNull(device, "ToEcu_App_CAN_Id")
                    Case "IDAppColumn" : value = StringaNonNull(device, "App_CAN_Id")
                    Case "BitRateAppColumn" : value = StringaNonNull(device, "BitRate")
                    Case "LineAppColumn" : value = StringaNonNull(device, "Line")
                    Case "ToECU_IDKerColumn" : value = StringaNonNull(device, "ToEcu_Kernel_CAN_Id")
                    Case "IDKerColumn" : value = StringaNonNull(device, "Kernel_CAN_Id")
                    Case "BitRateKerColumn" : value = StringaNonNull(device, "BitRate_Kernel")
                    Case "LineKerColumn" : value = StringaNonNull(device, "Line_Kernel")
                    ' A column name not in this list still gets its column, but with empty cells.
                    Case Else : value = ""
                End Select
                row.Cells(c + 1).Value = value
            Next
            panel.Rows.Add(row)
        Next
        grid.Refresh()
    End Sub

    ''' <summary>The list index of the grid's active row, -1 when none.</summary>
    Public Function GetIndiceDeviceCorrente(ByVal grid As SuperGridControl) As Integer
        ' TryCast gives Nothing when the active element is not a GridRow, which is then treated
        ' like having no active row.
        Dim row As GridRow = TryCast(grid.PrimaryGrid.ActiveRow, GridRow)
        If row Is Nothing Then Return -1
        ' The value comes from the hidden column, so it is a list index for the GetDevice_
        ' members, not a grid position.
        Return CInt(row.Cells("DeviceIndexColumn").Value)
    End Function

    ''' <summary>Makes the row of the last used device (registry) active; returns its list index, -1 when not shown.</summary>
    Public Function IndividuaNelDatabaseIndiceDiRigaDiUltimoDeviceUtilizzato(ByVal grid As SuperGridControl) As Integer
        ' The full registry name is tried first; the base name is tried only when the full name
        ' gives a negative index.
        Dim index As Integer = GetDevice_MainIndex(LeggiDeviceCompletoDaRegistro_WITHMultiDeviceId())
        If index < 0 Then index = GetDevice_MainIndex(LeggiDeviceBaseDaRegistro_WITHMultiDeviceID())
        ' A listed device that the search filtered out of the grid is not found here, so the
        ' result is -1.
        For Each row As GridRow In grid.PrimaryGrid.Rows
            If CInt(row.Cells("DeviceIndexColumn").Value) = index Then
                row.SetActive()
                row.IsSelected = True
                Return index
            End If
        Next
        ' Falls back to the first row so a non-empty grid still ends up with an active row.
        EnsureOneRowIsSelected(grid)
        Return -1
    End Function

    Public Sub EnsureOneRowIsSelected(ByVal grid As SuperGridControl)
        ' An existing active row is left alone, and an empty grid stays without one.
        If grid.PrimaryGrid.ActiveRow Is Nothing AndAlso grid.PrimaryGrid.Rows.Count > 0 Then
            Dim first As GridRow = CType(grid.PrimaryGrid.Rows(0), GridRow)
            first.SetActive()
            first.IsSelected = True
        End If
    End Sub

    ''' <summary>Makes the first row whose name holds the text active.</summary>
    Public Sub SearchDevice(ByVal grid As SuperGridControl, ByVal text As String)
        ' An empty text leaves the selection unchanged.
        If text = "" Then Return
        For Each row As GridRow In grid.PrimaryGrid.Rows
            ' Cell 1 holds the first requested column, which is the shown name when that column is
            ' ValueColumn. The first match from the top wins.
            If CStr(row.Cells(1).Value).IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0 Then
                row.SetActive()
                row.IsSelected = True
                row.EnsureVisible()
                Return
            End If
        Next
    End Sub

End Class
End Namespace
