Namespace Global.DorroLio
Public Class SharedConstants
    Public Const MEMOTS As Byte = 0
    Public Const ELFTS As Byte = 2

    'Must match up with content of memo file %MSBLSB_CONST
    Public Const MSBLSB_CONST As Int16 = 0
    Public Const LSBMSB_CONST As Int16 = 1

    Public Const ECURequestedSTLocation As Byte = 0
    Public Const FILEREQUESTESTDSTLOCATION As Byte = 1
    Public Const CAN_LINE_STRING As String = "CAN"
    Public Const K_LINE_STRING As String = "K-LINE"
    Public Const ETHERNET_LINE_STRING As String = "ETHERNET"

    'These values are used to set ApplicationCode2.ItemDevice_canconfiguration_comvalues(0).bUid in the database
    'With the advent of ethernet protocol we will need to change active line type to include Ethernet 11/11/2011
    Public Const CAN_LINE_CODE As Integer = 0
    Public Const K_LINE_CODE As Integer = 1
    ''' <summary>
    ''' Ethernet stores 4, not 2, so line codes cannot be derived from their order.
    ''' </summary>
    Public Const ETHERNET_LINE_CODE As Integer = 4

    ''' <summary>
    ''' Each member's value is the bit rate itself, so casting to Integer gives the rate directly.
    ''' </summary>
    Enum K_BITRATE
        K9600 = 9600
        K19200 = 19200
        K38400 = 38400
        K57600 = 57600
    End Enum

    Sub New()

    End Sub
End Class
End Namespace
