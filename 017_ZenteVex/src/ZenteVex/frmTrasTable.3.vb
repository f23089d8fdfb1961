' Loads a device's tables into the shared programming DataSet and sets form flags from the result.
' The device is looked up by name in the shared device list. The previous shared DataSet is then
' replaced, and the device XML is read into the new one. On success, properties, session tag and
' encryption flag are stored, and memory-map rows get a Binary_Format column.
Imports CalneZa.CommonModuleAC
Namespace ZenteVex
Partial Public Class frmTrasTable
    Inherits UserControl

#Region "CARICAMENTO TABELLA"

    Private Sub LoadDeviceData(ByVal NomeTabella As String)

        ' Set before the read, so the name is kept even if the read fails.
        _selectedDeviceName = NomeTabella

        Dim SourceDir As String = ""

        Dim DatiSincronizzati As Boolean

        Dim DispositivoCriptato As Boolean

        Dim intDevice_Index As Integer

        intDevice_Index = PriteVia.StartupModule.SharedData.GetDevice_Index(NomeTabella)

        _isBinaryDevice = PriteVia.StartupModule.SharedData.DtbHa_Binari(intDevice_Index)

        ' The old shared DataSet is disposed before it is replaced.
        If DeviceProgramming.ProgrammingConstants.SharedDataSet IsNot Nothing Then

            DeviceProgramming.ProgrammingConstants.SharedDataSet.Dispose()

        End If

        DeviceProgramming.ProgrammingConstants.SharedDataSet = New DataSet

        If PriteVia.StartupModule.SharedData.MyReadXML_device_MACRO(AppForms.AppContext.MainFormContainer.frmMDI, PriteVia.StartupModule.RemoteDeviceManager, PriteVia.StartupModule.DeviceAlterMode,
                DeviceProgramming.ProgrammingConstants.SharedDataSet, NomeTabella, DatiSincronizzati, 0, False, False, 0, 0, True, DispositivoCriptato, False, False) Then

            Call DeviceSelection.DevicePropertyLoader.LoadDeviceProperties(DeviceProgramming.ProgrammingConstants.SharedDataSet, DispositivoCriptato, NomeTabella, SourceDir)

            DeviceProgramming.ProgrammingConstants.SessionTag = _selectedDeviceName

            DeviceProgramming.ProgrammingConstants.DeviceIsEncrypted = DispositivoCriptato

            Call AddBinaryFormatColumn(DeviceProgramming.ProgrammingConstants.SharedDataSet)

            Dim intRowsCount = CType(PriteVia.StartupModule.SharedData.DevicesDataSet.Tables("Devices").Rows(intDevice_Index)("ChildrenCount"), Integer)
            ' A ChildrenCount of zero or less marks the device as having no children.
            _hasNoChildren = intRowsCount <= 0

        Else

            ' When the read fails, the flag is cleared rather than left from the previous device.
            _hasNoChildren = False

        End If

    End Sub

    Private Sub AddBinaryFormatColumn(ByVal dsTable As DataSet)

        ' All three tests must pass, so a repeated call never adds the column twice. Str returns "
        ' 2", and the leading space does not affect the filter.
        If dsTable.Tables.Contains("MemoryMap") AndAlso
            dsTable.Tables("MemoryMap").Select("ToDeviceVia=" + Str(CByte(2))).Length > 0 AndAlso
            Not dsTable.Tables("MemoryMap").Columns.Contains("Binary_Format") Then

            Dim mycolum As DataColumn = AggiungiCampo("Binary_Format", 1, False)
            dsTable.Tables("MemoryMap").Columns.Add(mycolum)

            ' Existing rows are set to False so none is left DBNull.
            For Each myrow As DataRow In dsTable.Tables("MemoryMap").Rows
                myrow("Binary_Format") = False
            Next myrow

        End If

    End Sub
#End Region

End Class
End Namespace
