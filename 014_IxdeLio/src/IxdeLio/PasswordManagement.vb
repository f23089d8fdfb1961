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

End Module
End Namespace
