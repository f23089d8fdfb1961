Imports TalvaLor
Imports DorroLio

Namespace DeviceEditor
''' <summary>
''' The device's communication settings as the suite reads them (DeviceMapClass, through
''' DeviceProperties.Get_Properties_ByDeviceName on the device's data set, kept under DeviceKey), and its
''' four base CAN identifiers (row 0 of table CAN_Id), which the window's boxes edit.
''' </summary>
Partial Friend Class frmDeviceEditor

    ''' <summary>The four base CAN identifiers: VIRT1 PC to ECU and VIRT3 ECU to PC of the application, VIRT2 and VIRT4 of the kernel.</summary>
    Public Enum CanBaseIdKind
        VIRT1
        VIRT2
        VIRT3
        VIRT4
    End Enum

    Private Shared ReadOnly CanIdColumns As String() = {"ToEcu_App_CAN_Id", "ToEcu_Kernel_CAN_Id", "App_CAN_Id", "Kernel_CAN_Id"}

    ''' <summary>A base CAN identifier as the device file writes it (e.g. 0x7E0); setting it marks the device changed.</summary>
    Public Property CanbaseECTIDEFI(ByVal ds As DataSet, ByVal kind As CanBaseIdKind) As String
        Get
            Return CalneZa.StringModule.StringaNonNull(ds.Tables("CAN_Id").Rows(0), CanIdColumns(kind)).Trim
        End Get
        Set(ByVal value As String)
            Dim row As DataRow = ds.Tables("CAN_Id").Rows(0)
            If CStr(row(CanIdColumns(kind))) = value Then Exit Property
            row(CanIdColumns(kind)) = value
            SetChangedflag(True)
        End Set
    End Property

    ''' <summary>The settings held for the device's key, made by CaricaDeviceSettings.</summary>
    Private ECTCommObj As New SyneBex("", False)
    Friend DeviceKey As String = ""

    Friend ReadOnly Property DeviceSettingsList As Dictionary(Of String, CalneZa.DeviceMapClass)
        Get
            Return ECTCommObj.DevIDVAR
        End Get
    End Property

    ''' <summary>The settings read again from the data set; modified tells whether reading them added missing settings to it.</summary>
    Public Sub CaricaDeviceSettings(ByRef modified As Boolean)
        DeviceProperties.Get_Properties_ByDeviceName(SharedVars.ECTDevicesXMLClassObj, ECTCommObj, New List(Of String), False, modified, False, False, DeviceDataSet, False, DeviceFileName, DeviceKey)
    End Sub

    ''' <summary>The grid of the device's further CAN ids, one row of CAN_Id_List each, shown while the device has that table (the special functions' multi-device switch).</summary>
    Public Sub CanIDs()
        IDGrid.Rows.Clear()
        IDListLayout.Visible = DeviceDataSet.Tables.Contains("CAN_Id_List")
        If DeviceDataSet.Tables.Contains("CAN_Id_List") Then
            For Each row As DataRow In DeviceDataSet.Tables("CAN_Id_List").Rows
                Dim efiId As Integer = CInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(CStr(row("ToEcu_App_CAN_Id")), False) / 8)
                Dim i As Integer = IDGrid.Rows.Add(1)
                IDGrid.Rows(i).Cells("APP_EFI_ID").Value = efiId & " (0x" & Hex(efiId) & ")"
                IDGrid.Rows(i).Cells("APP_PC_ECU").Value = row("ToEcu_App_CAN_Id")
                IDGrid.Rows(i).Cells("APP_ECU_PC").Value = row("App_CAN_Id")
                IDGrid.Rows(i).Cells("KER_PC_ECU").Value = row("ToEcu_Kernel_CAN_Id")
                IDGrid.Rows(i).Cells("KER_ECU_PC").Value = row("Kernel_CAN_Id")
            Next
        End If
        RemoveID.Enabled = IDGrid.Rows.Count > 0
    End Sub

    ''' <summary>An ELF file chosen by the user (elfName empty when the dialog is cancelled), starting from initialFile.</summary>
    Public Sub SelectElfFile(ByVal initialFile As String, ByRef elfName As String)
        OpenFileDialog1.Filter = "ELF (*.elf)|*.elf|*.*|*.*"
        OpenFileDialog1.FileName = initialFile
        elfName = If(OpenFileDialog1.ShowDialog(Me) = DialogResult.OK, OpenFileDialog1.FileName, "")
    End Sub

    ''' <summary>The window's title: its name and the device's (device index of the list).</summary>
    Public Sub SetTitle(ByVal remote As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface, ByVal deviceIndex As Integer)
        Text = GetLangItem(Name, "WINNAME") & " " & SharedVars.ECTDevicesXMLClassObj.GetDevice_BaseNameFromDeviceDatabaseIndex(deviceIndex)
    End Sub

    ''' <summary>The variable-name prefixes the ELF reading leaves out (ExcludedPrefixes box, separated by ; or ,).</summary>
    Public Function ExcludedPrefixesList() As List(Of String)
        Return ExcludedPrefixes.Text.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(p) p.Trim).Where(Function(p) p <> "").ToList()
    End Function

    ''' <summary>
    ''' The address ranges the ELF reading keeps (IncludedAddressRanges box: start-end pairs, hexadecimal 0x… or decimal,
    ''' separated by ; or ,); errore is set when a pair cannot be read or ends before it starts.
    ''' </summary>
    Public Function ParseIncludedAddressRanges(ByRef errore As Boolean) As List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange)
        Dim ranges As New List(Of TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange)
        errore = False
        For Each pair As String In IncludedAddressRanges.Text.Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            Dim ends As String() = pair.Split("-"c)
            Dim startError, endError As Boolean
            If ends.Length <> 2 Then errore = True : Continue For
            Dim r As TALDARIO.ELF.Sections.Dwarf_analyzer.AddressRange
            r.startAddress = CUInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(ends(0).Trim, startError))
            r.endAddress = CUInt(CalneZa.StringModule.ValTollerante_EsaDecSeparatori(ends(1).Trim, endError))
            If startError OrElse endError OrElse r.endAddress < r.startAddress Then errore = True : Continue For
            ranges.Add(r)
        Next
        Return ranges
    End Function

    ''' <summary>The ELF file of name elfName: ELF\elfName.ELF in the devices' folder (the one holding the device's .DEV folder).</summary>
    Public Function GetElfFullPath(ByVal elfName As String) As String
        Dim devicesFolder As String = IO.Path.GetDirectoryName(IO.Path.GetDirectoryName(DeviceFileName))
        Return devicesFolder & "\ELF\" & elfName & ".ELF"
    End Function

    ''' <summary>An ELF date as the device file keeps it (ELFData.ELFDate: year-month-day hours:minutes:seconds).</summary>
    Public Function DataFormattata(ByVal d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Function GetDateFromSwedishString(ByVal s As String) As Date
        Dim d As Date
        Date.TryParseExact(s, "yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, d)
        Return d
    End Function

    ''' <summary>The device's ELF file, and in d the date the device keeps for it.</summary>
    Public Function GetELFName(ByRef d As Date) As String
        d = GetDateFromSwedishString(CalneZa.StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFDate"))
        Return GetElfFullPath(CalneZa.StringModule.StringaNonNull(DeviceDataSet.Tables("ELFData").Rows(0), "ELFName"))
    End Function

    ''' <summary>The version of the device file's database layout, from row 0 of its Version table.</summary>
    Public Sub GetExtendedDeviceDatabaseVersion(ByRef version As CalneZa.VersionModule.MyVersion)
        Dim row As DataRow = DeviceDataSet.Tables("Version").Rows(0)
        version.Major = CInt(row("Major"))
        version.Minor = CInt(row("Minor"))
        version.Build = CInt(row("Build"))
        version.Revision = CInt(row("Revision"))
    End Sub

End Class
End Namespace
