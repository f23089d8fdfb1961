Imports System.IO
Imports System.Reflection
Imports Xunit

''' <summary>The calibration editor's test device (024), for the tests of its jobs.</summary>
Public Module DalmeTraDevice
    ''' <summary>The template's device with one 16-byte calibration table, selected in the window: a K1
    ''' constant at its start, then a 2 x 3 map of bytes (its 3 and 2 breakpoints, then its values), and
    ''' with checksum a 16-bit XOR checksum in its last two bytes; square: a 3 x 3 map in an 18-byte table; elf: the device of an ELF file; locked: its table not editable.</summary>
    Public Sub UseCalibrationDevice(Optional ByVal checksum As Boolean = False, Optional ByVal square As Boolean = False, Optional ByVal elf As Boolean = False, Optional ByVal locked As Boolean = False)
        WriteCalibrationDevice(checksum, square, elf, locked)
        CalibrationEditor.ApplicationModule.SharedData.LoadDeviceList(Nothing, Nothing, CalibrationEditor.ApplicationModule.CurrentAlterDevice, "TEST", False, False, False)
        ' As the window's opening leaves them: type 1 (main calibration), no notes, no table yet.
        For window As Integer = 0 To 1
            With AppState.CalibrationGlobals.Calibrations(window)
                .Device_selezionato_fullPathDeviceName = .CalibECTDevicesXMLClassObj.GetDevice_PathAndCompleteName(0)
                .BasicCalibrationInfo.num_bytes_tabella = 0
                .Requested_Calibration_Type_assignment = 1
                .default_Calibration_Type = 1
                .Notes = ""
            End With
        Next
    End Sub

    ''' <summary>The device of UseCalibrationDevice, written to DEVICE\ENGINE.DEV\ENGINE.XML.</summary>
    Public Sub WriteCalibrationDevice(Optional ByVal checksum As Boolean = False, Optional ByVal square As Boolean = False, Optional ByVal elf As Boolean = False, Optional ByVal locked As Boolean = False)
        Dim device As New DataSet
        device.ReadXml(Path.Combine("Templates", "template.XML"))
        device.Tables("CalibrationScalings").Rows(0)("Type") = 1
        AddRow(device, "Groups", "ID=G1", "VarNameL0=Group", "VarNameL1=Group")
        AddRow(device, "CalibrationValues", "FactoryName=K1", "CalibrationTypeID=MAIN", "Address=0x1000", "VarNameL0=K1", "VarNameL1=K1", "DescL0=K1", "DescL1=K1", "Type=1", "NByte=2", "NByteSingleValue=2", "Signed=false",
               "Var_ScalingID=IDENTITY", "Var_Min=0", "Var_Max=65535", "Var_MinEdit=0", "Var_MaxEdit=65535", "Var_Format=0", "GroupID=G1", "Exportable=true", "OffsetByte=0", "OffsetBit=0", "NBit=0", "NBits=0", "SubType=0", "ASAPName=K1")
        Dim map As New List(Of String) From {"FactoryName=M1", "CalibrationTypeID=MAIN", "Address=0x1002", "VarNameL0=M1", "VarNameL1=M1", "DescL0=M1", "DescL1=M1", "Type=3", "NByte=" & If(square, 15, 11), "NByteSingleValue=1", "Signed=false",
               "EquiSpaced=false", "GroupID=G1", "Exportable=true", "OffsetByte=2", "OffsetBit=0", "ASAPName=M1", "Var_Unit=-", "BreakPoint1_Count=3", "BreakPoint2_Count=" & If(square, 3, 2)}
        For Each axis As String In {"Var_", "BreakPoint1_", "BreakPoint2_"}
            map.AddRange({axis & "Label=" & axis, axis & "ScalingID=IDENTITY", axis & "Format=0", axis & "Unit=-", axis & "Min=0", axis & "Max=255", axis & "MinEdit=0", axis & "MaxEdit=255", axis & "ReferenceChannel="})
        Next
        AddRow(device, "CalibrationMaps", map.Distinct().ToArray())
        If checksum Then AddRow(device, "CalibrationValues", "FactoryName=CHK", "CalibrationTypeID=MAIN", "Address=0x100E", "VarNameL0=CHK", "VarNameL1=CHK", "DescL0=CHK", "DescL1=CHK", "Type=10", "NByte=2", "NByteSingleValue=2", "Signed=false",
               "Var_ScalingID=IDENTITY", "Var_Min=0", "Var_Max=65535", "Var_MinEdit=0", "Var_MaxEdit=65535", "Var_Format=0", "GroupID=G1", "Exportable=true", "OffsetByte=14", "OffsetBit=0", "NBit=0", "NBits=0", "SubType=1", "ASAPName=CHK")
        AddRow(device, "MemoryMap", "XA_AMMStartAddress=0x1000", "XA_AMMStopAddress=0x10" & If(square, "11", "0F"), "XAV_SizeValue=" & If(square, 18, 16), "ID=TAB", "CalibrationType=1", "Counter=0", "ToDeviceVia=0", "Editable=" & Not locked, "LearnEnable=false", "MaxShutDownTime=0", "FuelLearnValueSize=0", "mSecPauseAfterACK=0", "XA_FlashStartAddress=", "Binary_Format=true", "ReadableByApplication=true",
               "SRecordStartAddress=0x1000", "SRecordMaxSize=" & If(square, 18, 16), "SRecordFill=0xFF", "DescL0=Table", "DescL1=Table")
        AddRow(device, "CalibrationTypes", "ID=MAIN", "Category=1", "Address=0x1000")
        ' The microchip LSB first (the template's row, or a new one).
        If device.Tables.Contains("Microchip") AndAlso device.Tables("Microchip").Rows.Count > 0 Then device.Tables("Microchip").Rows(0)("MC_LSBMSB") = True Else AddRow(device, "Microchip", "MC_LSBMSB=true")
        ' An ELF device whose calibrations the device manager has validated.
        If elf Then
            device.Tables("ELFData").Rows(0)("ELFName") = "ENGINE.ELF"
            device.Tables("ValidationResult").Rows(0)("CalibrationsValidationResult") = True
        End If
        ' The other kinds of calibration object, none of them in this table.
        For Each kind As String In {"CalibrationLimits", "CalibrationCurves", "CalibrationSharedAxes", "CalibrationCuboids"}
            If Not device.Tables.Contains(kind) Then device.Tables.Add(kind)
            If Not device.Tables(kind).Columns.Contains("CalibrationTypeID") Then device.Tables(kind).Columns.Add("CalibrationTypeID")
        Next
        Directory.CreateDirectory(Path.Combine("DEVICE", "ENGINE.DEV"))
        device.WriteXml(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), XmlWriteMode.WriteSchema)
        ' Devices are read through a cache keyed on the file's time to the second: each kind its own.
        File.SetLastWriteTime(Path.Combine("DEVICE", "ENGINE.DEV", "ENGINE.XML"), New Date(2026, 1, 1).AddSeconds(If(checksum, 1, If(square, 2, If(elf, 3, If(locked, 4, 0))))))
    End Sub

    Private Sub AddRow(ByVal data As DataSet, ByVal table As String, ByVal ParamArray values As String())
        If Not data.Tables.Contains(table) Then data.Tables.Add(table)
        ' The template's calibration table (its memory map's row) is the one filled.
        Dim row As DataRow = If(table = "MemoryMap", data.Tables(table).Rows(0), data.Tables(table).NewRow())
        For Each value As String In values
            Dim parts As String() = value.Split("="c)
            If Not data.Tables(table).Columns.Contains(parts(0)) Then data.Tables(table).Columns.Add(parts(0), If(Boolean.TryParse(parts(1), Nothing), GetType(Boolean), If(Integer.TryParse(parts(1), Nothing), GetType(Integer), GetType(String))))
            row(parts(0)) = parts(1)
        Next
        If row.RowState = DataRowState.Detached Then data.Tables(table).Rows.Add(row)
    End Sub

    ''' <summary>The calibration table of a window (0 unless given) after file is opened in it through the File open code.</summary>
    Public Function Opened(ByVal file As String, Optional ByVal window As Integer = 0) As Byte()
        Assert.True(CalibrationFiles.CalibrationLoader.OpenCalibrationFile(window, "", False, Path.GetFullPath(file)))
        Return AppState.CalibrationGlobals.Calibrations(window).Tabella_array_0based.Take(AppState.CalibrationGlobals.Calibrations(window).BasicCalibrationInfo.num_bytes_tabella).ToArray()
    End Function

    ''' <summary>
    ''' Runs action, answering the windows it opens modally: the S-record address space with its OK,
    ''' any other (a message) by closing it. Returns the texts of the messages.
    ''' </summary>
    Public Function Answered(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not f.Modal Then Continue For
                                       If f.Controls.ContainsKey("_comandi_0") Then
                                           CType(f.Controls("_comandi_0"), Button).PerformClick()
                                       Else
                                           Dim message As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                           texts.Add(If(message Is Nothing, f.Text, CStr(message.GetValue(f))))
                                           f.Close()
                                       End If
                                       Exit For
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
        Return texts
    End Function
End Module
