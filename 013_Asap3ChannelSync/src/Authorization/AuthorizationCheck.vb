Namespace Authorization
''' <summary>
''' The ASAP3 rights of the interface permission key (byte 1 as read: bit 0 text channels, bit 1
''' pot channels, bit 7 full). A key that cannot be read grants nothing.
''' </summary>
Module AuthorizationCheck
    Public IsAuthorized As Boolean
    ''' <summary>Writing (SET_PARAMETER) is allowed.</summary>
    Public AccessLevel As Boolean

    Public Function Verify(ByVal forceRead As Boolean) As Boolean
        Dim key(31) As Byte
        IsAuthorized = False
        AccessLevel = False
        If Not DeviceSession.AppContext.CommChannels(0).ECTCommObj.SCO_LeggiAutorizzazioni(key, forceRead) Then Return False
        IsAuthorized = (key(1) And &H81) <> 0
        AccessLevel = (key(1) And &H82) <> 0
        Return True
    End Function
End Module
End Namespace

Namespace AccessControl
Module PermissionStore
    Public Function ReadPermissions(ByVal forceRead As Boolean) As Boolean
        Return Authorization.AuthorizationCheck.Verify(forceRead)
    End Function

    ''' <summary>The session may go on while the key still grants ASAP3.</summary>
    Public ReadOnly Property AllowsContinuousRun As Boolean
        Get
            Return Authorization.AuthorizationCheck.IsAuthorized
        End Get
    End Property
End Module
End Namespace
