Namespace IxdeLio
''' <summary>
''' The channels panel shown again after a channel's property changed on its bar (correction type,
''' connector, unit, logger settings): its grid, the current channel and the bar.
''' </summary>
Module ProgramProperties

    ''' <summary>Channel index (base 0) shown again as the current one.</summary>
    Public Sub PuntaTivu_Sample(ByVal index As Integer, ByVal reload As Boolean)
        GetChannelsControl().VisualizzaCanale(index, reload)
    End Sub

    ''' <summary>The channels related to the one changed shown again in the grid.</summary>
    Public Sub CanaliRelatedByChannelsTable(ByVal grid As DataGridView)
        grid.Refresh()
    End Sub

    ''' <summary>The grid shown again on the device's Channels table.</summary>
    Public Sub RiempiListaSchema()
        GetChannelsControl().RiempiDataGridCanali()
    End Sub

    ''' <summary>The grid drawn again after a correction type changed.</summary>
    Public Sub AdCorrectionType(ByVal grid As DataGridView)
        grid.Refresh()
    End Sub

    ''' <summary>The bar shown again after the connector type changed.</summary>
    Public Sub FillDevicesOfSelectedType(ByVal connectorTypeIndex As Integer)
        GetChannelsControl().ChannelsBar.PropertyControlRefresh()
    End Sub

    Public Sub FillSelectorChannelInfoControls()
        GetChannelsControl().ChannelsBar.PropertyControlRefresh()
    End Sub

    Public Sub ExtractAndApplyUnitOfMeasureCode()
        GetChannelsControl().ChannelsBar.PropertyControlRefresh()
    End Sub

End Module
End Namespace
