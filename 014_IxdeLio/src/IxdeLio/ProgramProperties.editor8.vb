Namespace IxdeLio
''' <summary>The channel bar's follow-ups: the channels panel shown again after a change of the current channel.</summary>
Partial Module ProgramProperties

    ''' <summary>Channel indice shown again in the panel.</summary>
    Public Sub PuntaTivu_Sample(ByVal indice As Integer, ByVal ricarica As Boolean)
        GetChannelsControl().VisualizzaCanale(indice, ricarica)
    End Sub

    ''' <summary>The channels grid drawn again.</summary>
    Public Sub CanaliRelatedByChannelsTable(ByVal griglia As DataGridView)
        griglia.Refresh()
    End Sub

    Public Sub AdCorrectionType(ByVal griglia As DataGridView)
        griglia.Refresh()
    End Sub

    ''' <summary>The current channel's values shown again from its row.</summary>
    Public Sub RiempiListaSchema()
        If GetChannelsControl().ChannelsNavigator.BindingSource IsNot Nothing Then GetChannelsControl().ChannelsNavigator.BindingSource.ResetCurrentItem()
    End Sub

    Public Sub FillDevicesOfSelectedType(ByVal tipo As Integer)
        RiempiListaSchema()
    End Sub

    Public Sub FillSelectorChannelInfoControls()
        RiempiListaSchema()
    End Sub

    Public Sub ExtractAndApplyUnitOfMeasureCode()
        RiempiListaSchema()
    End Sub

End Module
End Namespace
