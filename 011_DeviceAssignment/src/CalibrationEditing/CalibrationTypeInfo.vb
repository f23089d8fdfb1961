Namespace CalibrationEditing
    Partial Module CalibrationEditorModule

        ''' <summary>
        ''' What a WM_COPYDATA from a tool says about a calibration being edited (wParam 1002/1003
        ''' opened, 1102/1103 closed, 1152/1153 closed without cleanup, 1202/1203/1205 saved,
        ''' 1302/1303 bytes changed).
        ''' </summary>
        Public Enum CalibrationTypeInfo
            FullData
            FixedBlock
            PartialData
            SingleValue
            ModifiedBytes
        End Enum

    End Module
End Namespace
