Namespace IxdeLio
Partial Module EditorPages

    Private VirtualChannelsPanel As VirtualChannelsControl
    Private TypesPanel As TypesControl
    Private FormulasPanel As FormulasControl
    Private GroupsPanel As GroupsControl
    Private CurvesPanel, MapsPanel, CuboidsPanel, SharedAxesPanel As ArrayContainerControl

    Public Function GetVirtualChannelsControl() As VirtualChannelsControl
        Return Placed(VirtualChannelsPanel, frmDeviceEditor.VirtualChannels_Sfondo)
    End Function

    Public Function GetTypesControl() As TypesControl
        Return Placed(TypesPanel, frmDeviceEditor.Types_Sfondo)
    End Function

    Public Function GetFormulasControl() As FormulasControl
        Return Placed(FormulasPanel, frmDeviceEditor.Formulas_Sfondo)
    End Function

    Public Function GetGroupsControl() As GroupsControl
        Return Placed(GroupsPanel, frmDeviceEditor.Groups_Sfondo)
    End Function

    ''' <summary>The calibration arrays' panel of table nomeTabella, placed in its page at its first call.</summary>
    Private Function ArrayPlaced(ByRef panel As ArrayContainerControl, ByVal page As Panel, ByVal nomeTabella As String) As ArrayContainerControl
        If panel Is Nothing Then Placed(panel, page).NomeTabella = nomeTabella
        Return panel
    End Function

    Public Function GetCalibrationCurvesControl() As ArrayContainerControl
        Return ArrayPlaced(CurvesPanel, frmDeviceEditor.Curves_Sfondo, "CalibrationCurves")
    End Function

    Public Function GetCalibrationMapsControl() As ArrayContainerControl
        Return ArrayPlaced(MapsPanel, frmDeviceEditor.Maps_Sfondo, "CalibrationMaps")
    End Function

    Public Function GetCalibrationCuboidsControl() As ArrayContainerControl
        Return ArrayPlaced(CuboidsPanel, frmDeviceEditor.Cuboids_Sfondo, "CalibrationCuboids")
    End Function

    Public Function GetCalibrationSharedAxesControl() As ArrayContainerControl
        Return ArrayPlaced(SharedAxesPanel, frmDeviceEditor.SharedAxes_Sfondo, "CalibrationSharedAxes")
    End Function

    ''' <summary>The tab of an array panel that shows part dimensione of an object: 0 its values, 1–3 its breakpoints.</summary>
    Public Function DimensionIndexToTabIndex(ByVal dimensione As Integer) As String
        Return If(dimensione = 0, "ValueBand", "Bp" & dimensione & "Band")
    End Function

End Module
End Namespace
