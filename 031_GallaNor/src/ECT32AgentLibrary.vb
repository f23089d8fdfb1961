''' <summary>
''' The programs' side of the remoting to the communication agent (019_ECTCommAgent), the process
''' that holds the ECU client and serves RemotableCOMMInterface over IPC.
''' </summary>
Public Module ECT32AgentLibrary

    ''' <summary>
    ''' Makes the start/stop object on the first call and reaches the agent through it: True when
    ''' InterfaceObj is the agent's object.
    ''' </summary>
    Public Function Inizializzazione32AgentRemoting(ByRef StartStopObj As RemotableCOMMStartStopClass, ByRef InterfaceObj As RemotableCOMMInterface) As Boolean
        If StartStopObj Is Nothing Then StartStopObj = New RemotableCOMMStartStopClass
        Return StartStopObj.InitRemoting(InterfaceObj)
    End Function

End Module
