''' <summary>
''' Names of the message windows through which the programs reach each other.
''' </summary>
Public Module ConstantsModule
    Public Const ECTDNDisplayMessageManagerWindowsName As String = "ELVENO_ECTDN_DISPLAY_MSG_MANAGER"
    Public Const ECTDNCalibrationMessageManagerWindowsName As String = "ELVENO_ECTDN_CALIBRATION_MSG_MANAGER"
End Module
