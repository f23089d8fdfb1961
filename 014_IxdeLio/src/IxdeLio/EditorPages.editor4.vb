' Hands out the window's virtual channels, types, formulas and groups panels. Each getter passes
' its field ByRef to Placed in EditorPages.vb, so the first call creates the panel, docks it in
' its *_Sfondo page and stores it, and later calls return that same panel.
' DimensionIndexToTabIndex turns an object's part number into the name of the array panel's tab.
Namespace IxdeLio
Partial Module EditorPages

    Private VirtualChannelsPanel As VirtualChannelsControl
    Private TypesPanel As TypesControl
    Private FormulasPanel As FormulasControl
    Private GroupsPanel As GroupsControl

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

    ''' <summary>The tab of an array panel that shows part dimensione of an object: 0 its values, 1–3 its breakpoints.</summary>
    Public Function DimensionIndexToTabIndex(ByVal dimensione As Integer) As String
        ' Part 0 gives "ValueBand" and part 2 gives "Bp2Band"; any other number also builds a
        ' name, e.g. 4 gives "Bp4Band".
        Return If(dimensione = 0, "ValueBand", "Bp" & dimensione & "Band")
    End Function

End Module
End Namespace
