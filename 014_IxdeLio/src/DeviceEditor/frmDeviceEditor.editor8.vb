Namespace DeviceEditor
Partial Friend Class frmDeviceEditor

    ''' <summary>The calibration values panel drawn again after its objects changed.</summary>
    Public Sub DisplaySimpleCalTables()
        If GetCalibrationValuesControl() IsNot Nothing Then GetCalibrationValuesControl().Refresh()
    End Sub

End Class
End Namespace
