''' <summary>
''' The device side of a memory map row: the channel its ToDeviceVia names. Programming reads 2
''' as a pseudo-EEPROM and 4 as an external application; the others reach the ECU directly.
''' </summary>
Public NotInheritable Class Dispositivo
    Public Enum Canali
        CAN = 0
        UART = 1
        CAN2 = 3
        UART2 = 5
    End Enum
End Class

''' <summary>
''' The serial number a production file is written for: NK asks for none (0).
''' </summary>
Public Enum DeviceType
    NK = 0
End Enum

''' <summary>
''' CalibrationInfoType.TabelType of a calibration written out whole as binary data (0: every
''' field is read, as for the other binary tables).
''' </summary>
Public Enum CalibrazioneAssoluta_TabelType
    BinData = 0
End Enum

''' <summary>
''' Field type codes of CalneZa.AggiungiCampo (4: Int32).
''' </summary>
Public Enum FieldType
    t_Int = 4
End Enum
