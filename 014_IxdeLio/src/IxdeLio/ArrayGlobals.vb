Namespace IxdeLio
''' <summary>
''' The breakpoint controls of the calibration-array panels: one BpControl in each band of the panel of
''' its kind (ValueBand edits the values, columns "Var_"; Bp1Band–Bp3Band the breakpoints, columns
''' "BreakPoint1_"…), placed at its first call; and the window's calibrations page, whose Enabled lets the
''' array panels refresh their fields.
''' </summary>
Partial Module ArrayGlobals

    Private ReadOnly BandControls As New Dictionary(Of String, BpControl)

    ''' <summary>The BpControl of band of the array panel of kind tipo (0 shared axes, 1 curves, 2 maps, 3 cuboids).</summary>
    Private Function BandControl(ByVal tipo As Byte, ByVal band As String, ByVal prefisso As String) As BpControl
        Dim bp As BpControl = Nothing
        If BandControls.TryGetValue(tipo & band, bp) Then Return bp
        Dim panel As ArrayContainerControl = Choose(tipo + 1, GetCalibrationSharedAxesControl(), GetCalibrationCurvesControl(), GetCalibrationMapsControl(), GetCalibrationCuboidsControl())
        ' Its kind: 3 a shared axis, 0 a breakpoint or value of an array; its section: 0 the values, 1–3 the breakpoint.
        Dim sezione As Byte = If(band = "ValueBand", CByte(0), CByte(Val(band.Substring(2, 1))))
        bp = New BpControl(If(tipo = 0, CByte(3), CByte(0)), sezione, prefisso) With {.Dock = DockStyle.Fill}
        panel.ArrayTabControl.Tabs(band).AttachedControl.Controls.Add(bp)
        AddHandler bp.BPCountChanged, AddressOf panel.ArrayBPXCOUNTChanged
        AddHandler bp.BPPrefixStatusChanged, AddressOf panel.ArrayBPPrefixStatusChanged
        AddHandler bp.ReloadArrayItemFromBP, AddressOf panel.ReloadArrayItem
        AddHandler bp.CheckExportToAsap2, AddressOf panel.CheckExportToAsap2_Method
        BandControls.Add(tipo & band, bp)
        Return bp
    End Function

    Public ReadOnly Property CalibrationsItem As TabPage
        Get
            Return DeviceEditor.frmDeviceEditor.TabPageCalibrations
        End Get
    End Property

    Public ReadOnly Property VariableArrayRecordset As BpControl
        Get
            Return BandControl(0, "Bp1Band", "BreakPoint1_")
        End Get
    End Property

    Public ReadOnly Property Var_ArrayRecordset As BpControl
        Get
            Return BandControl(1, "ValueBand", "Var_")
        End Get
    End Property

    Public ReadOnly Property CalibrationArrayRecordset As BpControl
        Get
            Return BandControl(1, "Bp1Band", "BreakPoint1_")
        End Get
    End Property

    Public ReadOnly Property Var_MapRecordset As BpControl
        Get
            Return BandControl(2, "ValueBand", "Var_")
        End Get
    End Property

    Public ReadOnly Property BreakPoint1_MapRecordset As BpControl
        Get
            Return BandControl(2, "Bp1Band", "BreakPoint1_")
        End Get
    End Property

    Public ReadOnly Property BreakPoint2_MapRecordset As BpControl
        Get
            Return BandControl(2, "Bp2Band", "BreakPoint2_")
        End Get
    End Property

    Public ReadOnly Property Var_CuboidRecordset As BpControl
        Get
            Return BandControl(3, "ValueBand", "Var_")
        End Get
    End Property

    Public ReadOnly Property BreakPoint1_CuboidRecordset As BpControl
        Get
            Return BandControl(3, "Bp1Band", "BreakPoint1_")
        End Get
    End Property

    Public ReadOnly Property BreakPoint2_CuboidRecordset As BpControl
        Get
            Return BandControl(3, "Bp2Band", "BreakPoint2_")
        End Get
    End Property

    Public ReadOnly Property BreakPoint3_CuboidRecordset As BpControl
        Get
            Return BandControl(3, "Bp3Band", "BreakPoint3_")
        End Get
    End Property

    ''' <summary>The array panels whose type box follows their record (ComboTypeChangedField).</summary>
    Public ReadOnly Property LoadingSharedAxesRecordset As ArrayContainerControl
        Get
            Return GetCalibrationSharedAxesControl()
        End Get
    End Property

    Public ReadOnly Property LoadingCurvesRecordset As ArrayContainerControl
        Get
            Return GetCalibrationCurvesControl()
        End Get
    End Property

    Public ReadOnly Property LoadingMapsRecordset As ArrayContainerControl
        Get
            Return GetCalibrationMapsControl()
        End Get
    End Property

    Public ReadOnly Property LoadingCuboidsRecordset As ArrayContainerControl
        Get
            Return GetCalibrationCuboidsControl()
        End Get
    End Property

    ''' <summary>The memory area that holds the calibrations (the memory map's first area of calibration type 1), which an array's address must fall in.</summary>
    Public ReadOnly Property NameELF_KF As String
        Get
            Dim aree As DataRow() = DeviceDataSet.Tables("MemoryMap").Select("CalibrationType = 1")
            Return If(aree.Length = 0, "", CStr(aree(0)("ID")))
        End Get
    End Property

End Module
End Namespace
