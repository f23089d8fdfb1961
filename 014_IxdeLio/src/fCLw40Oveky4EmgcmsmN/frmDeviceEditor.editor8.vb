Namespace fCLw40Oveky4EmgcmsmN
Partial Friend Class frmDeviceEditor

    ''' <summary>A calibration object's row changed by a panel: the device marked changed.</summary>
    Public Sub SetEditedFromRow(ByVal row As DataRow)
        AziendaDeviceModified(row.RowState <> DataRowState.Unchanged)
    End Sub

    ''' <summary>The calibration values panel drawn again after its objects changed.</summary>
    Public Sub DisplaySimpleCalTables()
        If GetCalibrationValuesControl() IsNot Nothing Then GetCalibrationValuesControl().Refresh()
    End Sub

End Class
End Namespace
