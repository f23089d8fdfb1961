Namespace IxdeLio
''' <summary>
''' The editor's panels, one of each, placed at their first call in the empty page of the window
''' (frmDeviceEditor's *_Sfondo panels) that their tab names.
''' </summary>
Module EditorPages

    Private ChannelsPanel As ChannelsControl
    Private ScalingsPanel As ScalingsControl
    Private IncrementsPanel As IncrementsControl
    Private ValuesPanel As Values_Control
    Private ArrayPanels(3) As ArrayContainerControl
    Private MemoryPanel As Memory_Control

    ''' <remarks>The panel is known before its constructor runs, so the panel's own calls of its getter there reach it.</remarks>
    Private Function Placed(Of T As {Control, New})(ByRef panel As T, ByVal page As Panel) As T
        If panel Is Nothing Then
            panel = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
            GetType(T).GetConstructor(Type.EmptyTypes).Invoke(panel, Nothing)
            panel.Dock = DockStyle.Fill
            page.Controls.Add(panel)
        End If
        Return panel
    End Function

    Public Function GetChannelsControl() As ChannelsControl
        Return Placed(ChannelsPanel, frmDeviceEditor.Channels_Sfondo)
    End Function

    Public Function GetScalingsControl() As ScalingsControl
        Return Placed(ScalingsPanel, frmDeviceEditor.Scalings_Sfondo)
    End Function

    Public Function GetIncrementsControl() As IncrementsControl
        Return Placed(IncrementsPanel, frmDeviceEditor.Increments_Sfondo)
    End Function

    Public Function GetCalibrationValuesControl() As Values_Control
        Return Placed(ValuesPanel, frmDeviceEditor.Values_Sfondo)
    End Function

    ''' <summary>The memory map's panel, in the window's memory-map page.</summary>
    Public Function GetMemoryControl() As Memory_Control
        Return Placed(MemoryPanel, frmDeviceEditor.TabPageMemoryMap)
    End Function

    ''' <summary>The array panel of kind tipo (0 shared axes, 1 curves, 2 maps, 3 cuboids), its kind set when it is placed.</summary>
    Private Function ArrayPanel(ByVal tipo As Byte, ByVal page As Panel) As ArrayContainerControl
        If ArrayPanels(tipo) Is Nothing Then
            Placed(ArrayPanels(tipo), page).SetTipoArray(tipo)
        End If
        Return ArrayPanels(tipo)
    End Function

    Public Function GetCalibrationSharedAxesControl() As ArrayContainerControl
        Return ArrayPanel(0, frmDeviceEditor.SharedAxes_Sfondo)
    End Function

    Public Function GetCalibrationCurvesControl() As ArrayContainerControl
        Return ArrayPanel(1, frmDeviceEditor.Curves_Sfondo)
    End Function

    Public Function GetCalibrationMapsControl() As ArrayContainerControl
        Return ArrayPanel(2, frmDeviceEditor.Maps_Sfondo)
    End Function

    Public Function GetCalibrationCuboidsControl() As ArrayContainerControl
        Return ArrayPanel(3, frmDeviceEditor.Cuboids_Sfondo)
    End Function

    ' The window's navigator handlers name the array panels as the first commit's ArrayGlobals does: variables
    ' the shared axes (kind 0), calibrations the curves (kind 1), then, in the same order, tables the maps and
    ' identifiers the cuboids.
    Public Function VariablesEditor() As ArrayContainerControl
        Return GetCalibrationSharedAxesControl()
    End Function

    Public Function VariablesBinding() As BindingSource
        Return VariablesEditor().MyNavigator.BindingSource
    End Function

    Public Function CalibrationsEditor() As ArrayContainerControl
        Return GetCalibrationCurvesControl()
    End Function

    Public Function CalibrationsBinding() As BindingSource
        Return CalibrationsEditor().MyNavigator.BindingSource
    End Function

    Public Function TablesEditor() As ArrayContainerControl
        Return GetCalibrationMapsControl()
    End Function

    Public Function TablesBinding() As BindingSource
        Return TablesEditor().MyNavigator.BindingSource
    End Function

    Public Function IdentifiersEditor() As ArrayContainerControl
        Return GetCalibrationCuboidsControl()
    End Function

    Public Function IdentifiersBinding() As BindingSource
        Return IdentifiersEditor().MyNavigator.BindingSource
    End Function

End Module
End Namespace
