''' <summary>
''' Sources named in the XML server's debug messages.
''' </summary>
Public Enum Enm_MessageSource
    MainmenuClassModule = 1
    XMLServer = 51
End Enum
