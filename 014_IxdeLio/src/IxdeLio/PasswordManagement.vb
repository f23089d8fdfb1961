Namespace IxdeLio
''' <summary>The channel properties changed by the panels, reported so that the device is saved with them.</summary>
Module PasswordManagement

    ''' <summary>Each property change is reported even when its row shows none (the row accepted already).</summary>
    Public TrackPropertyChanges As Boolean

    ''' <summary>modificato tells whether the channel riga was changed; the device is then marked changed.</summary>
    Public Sub AddPropertyChanged(ByVal traccia As Boolean, ByVal riga As DataRow, ByVal dati As DataSet, ByRef modificato As Boolean)
        modificato = traccia OrElse riga.RowState <> DataRowState.Unchanged
        If modificato Then SetChangedflag(True)
    End Sub

    Public Sub AddPropertyChanged(ByVal traccia As Boolean, ByVal riga As DataRow, ByRef modificato As Boolean, ByVal accetta As Boolean)
        AddPropertyChanged(traccia, riga, riga.Table.DataSet, modificato)
        If accetta AndAlso modificato Then riga.AcceptChanges()
    End Sub

    ''' <summary>The logger period stored for the channel: the position chosen in the bar's period list.</summary>
    Public Function CodifyLoggerMaxPer(ByVal indice As Short) As Short
        Return indice
    End Function

    ''' <summary>The channel's multiplication factor has no field of its own in the device: nothing is computed (nothing hands its handler an event).</summary>
    Public Sub ComputeMFactor()
    End Sub

End Module
End Namespace
