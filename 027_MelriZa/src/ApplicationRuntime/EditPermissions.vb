Namespace AccessControl
''' <summary>
''' What the interface's permission key allows the display program (SyneBex.SCO_LeggiAutorizzazioni,
''' bytes as the main menu lists them: byte 3 bit 0 "Display - modify", bit 7 "Display - full";
''' byte 12 bit 0 "Diag - memory dump", bit 2 "Diag - memory address", bit 7 "Diag - full").
''' Without a key, off line or after a failed read nothing is allowed.
''' </summary>
Public Module EditPermissions
    ''' <summary>Editing the pages and sending values and commands to the ECU.</summary>
    Public CanEdit As Boolean
    ''' <summary>Reading memory dumps (control type 13).</summary>
    Public CanReadTables As Boolean
    ''' <summary>Reading memory values (control type 11).</summary>
    Public CanReadStrings As Boolean

    Public ReadOnly Property CanEditValues As Boolean
        Get
            Return CanEdit
        End Get
    End Property
    Public ReadOnly Property CanSendCommands As Boolean
        Get
            Return CanEdit
        End Get
    End Property
    Public ReadOnly Property CommandsAllowed As Boolean
        Get
            Return CanEdit
        End Get
    End Property
    ''' <summary>Showing memory dumps (control type 13), which the poll reads with CanReadTables.</summary>
    Public ReadOnly Property TextUpdatesAllowed As Boolean
        Get
            Return CanReadTables
        End Get
    End Property
    Public ReadOnly Property EditFromCommunicationEnabled As Boolean
        Get
            Return CanEdit
        End Get
    End Property
    Public ReadOnly Property flagEnaReplaceAndSetSet As Boolean
        Get
            Return CanEdit
        End Get
    End Property

    ''' <summary>Reads the key through the first device (forceRead: from the ECU, not the copy read at connection).</summary>
    Public Sub UpdatePermissions(ByVal forceRead As Boolean)
        SetEditEnabled(False)
        Dim key() As Byte = Nothing
        Try
            If AppContext.AppContext.Devices Is Nothing OrElse AppContext.AppContext.Devices.Count = 0 Then Exit Sub
            If Not AppContext.AppContext.Devices(0).ECTCommObj.SCO_LeggiAutorizzazioni(key, forceRead) Then Exit Sub
        Catch ex As Exception
            Exit Sub
        End Try
        If key Is Nothing OrElse key.Length < 13 Then Exit Sub
        CanEdit = (key(3) And &H81) <> 0
        CanReadTables = (key(12) And &H81) <> 0
        CanReadStrings = (key(12) And &H84) <> 0
    End Sub

    ''' <summary>True takes the key's answer again; False allows nothing until the next read.</summary>
    Public Sub SetEditEnabled(ByVal enabled As Boolean)
        If enabled Then UpdatePermissions(False) : Exit Sub
        CanEdit = False
        CanReadTables = False
        CanReadStrings = False
    End Sub

    ''' <summary>Read-only allows nothing; otherwise the key decides.</summary>
    Public Sub SetReadOnly(ByVal readOnlyMode As Boolean)
        SetEditEnabled(Not readOnlyMode)
    End Sub
End Module
End Namespace
