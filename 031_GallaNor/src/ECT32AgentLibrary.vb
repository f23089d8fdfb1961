''' <summary>
''' The programs' side of the remoting to the communication agent (019_ECTCommAgent), the process
''' that holds the ECU client and serves RemotableCOMMInterface over IPC.
''' </summary>
Public Module ECT32AgentLibrary

    ''' <summary>
    ''' Makes the start/stop object on the first call and reaches the agent through it: True when
    ''' InterfaceObj is the agent's object. When the agent does not answer, Bin\ECTCommAgent.exe is
    ''' started (by its full path: Mono starts no relative one) and asked again for up to 10 s.
    ''' </summary>
    Public Function Inizializzazione32AgentRemoting(ByRef StartStopObj As RemotableCOMMStartStopClass, ByRef InterfaceObj As RemotableCOMMInterface) As Boolean
        If StartStopObj Is Nothing Then StartStopObj = New RemotableCOMMStartStopClass
        If Not StartStopObj.InitRemoting(InterfaceObj) Then Return False
        If AgentAnswers(InterfaceObj) Then Return True
        Try
            Process.Start(New ProcessStartInfo(IO.Path.GetFullPath((GET_Directory_Installation_ECT("Bin") & "\ECTCommAgent.exe").Replace("\"c, IO.Path.DirectorySeparatorChar))) With {.UseShellExecute = False})
        Catch ex As Exception
            SendDebugMessage(0, "Cannot start the communication agent: " & ex.Message)
            Return False
        End Try
        Dim started As Integer = Environment.TickCount
        Do
            Threading.Thread.Sleep(200)
            If AgentAnswers(InterfaceObj) Then Return True
        Loop While Environment.TickCount - started < 10000
        Return False
    End Function

    ''' <summary>True when a call through the agent's object comes back.</summary>
    Private Function AgentAnswers(ByVal InterfaceObj As RemotableCOMMInterface) As Boolean
        Try
            InterfaceObj.GetCANBitRateList()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
