''' <summary>
''' The kinds of calibration table the calibration editor opens: where the table comes from
''' (CalibrationInfoType.TabelType) and which of the ECU's calibrations it is (the MemoryMap's
''' CalibrationType: 1 main, 2 learn, 3 setup).
''' </summary>
Public Class apriCalibrazioneStartStop
    Public Enum TipoTabella As Integer
        Nessuna = 0
        ''' <summary>A calibration page read from and written to the ECU (on line).</summary>
        Calibration = 1
        PaginaECU = 1
        ECUTable = 1
        ''' <summary>A calibration file (map) opened off line (the kind its open sets, as a new window's).</summary>
        Mappa = 0
        Calibration_library = 0
        UserCustomizedTable = 0
    End Enum

    Public Enum TipoCalibrazione As Integer
        StandardCal = 1
        TorqueMonitorCal = 2
        SetupCal = 3
        Cal01 = 1
        Cal02 = 2
    End Enum
End Class

''' <summary>
''' The table kinds that carry a calibration array: 0 one read from a file, 1 an ECU page whose
''' channels must be known to the ELF.
''' </summary>
Public Enum ENUM_CALIBRATION_ARRAY_MBx As Integer
    MB0 = 0
    MB1 = 1
End Enum
