Namespace IxdeLio
Partial Public Class MemoryDownloadControl

    ''' <summary>Every field of the download addresses holds a value (a row just added takes its defaults), so the panel reads each row.</summary>
    Private Sub VerificaVariabilita()
        For Each riga As DataRow In DeviceDataSet.Tables("TabDownloadAddresses").Rows
            If riga.RowState <> DataRowState.Deleted Then RiempiCampiVuoti(riga)
        Next
    End Sub

End Class
End Namespace
