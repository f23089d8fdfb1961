Imports RemoteDeviceManagementStartStop

Namespace DorroLio

    ''' <summary>
    ''' The device programs' link to the device-database server of the main menu
    ''' (ipc://EFIECTIPCPort/EFIECTXMLServer).
    ''' </summary>
    Public Module ECTDatabaseServerCode

        ''' <summary>
        ''' Connects to the main menu's server; when none answers, a server object of this process
        ''' (which reads and writes the files itself) takes its place. isSilent tells whether the
        ''' local one is used. Returns False only when neither can be had.
        ''' </summary>
        Public Function SearchForDatabaseServerAndSetALocalOneIfMissing(ByVal showMessages As Boolean, ByRef isSilent As Boolean, ByRef startStopObj As RemoteDeviceManagementStartStopClass, ByRef interfaceObj As RemoteDeviceManagementInterface.IRemoteDeviceManagementInterface) As Boolean
            If startStopObj Is Nothing Then startStopObj = New RemoteDeviceManagementStartStopClass
            Try
                If startStopObj.InitRemoting(interfaceObj) Then
                    interfaceObj.Version()
                    isSilent = False
                    Return True
                End If
            Catch ex As Exception
                CalneZa.CommonModuleAC.SuperDebugPrint("database server: " & ex.Message)
            End Try
            Try
                interfaceObj = New RemoteDeviceManagementTypeLib.RemoteDeviceManagementTypeLibClass()
                isSilent = True
                Return True
            Catch ex As Exception
                If showMessages Then MsgBox("Can't reach the device database server:" & vbCrLf & ex.Message, MsgBoxStyle.Critical, "Error")
                interfaceObj = Nothing
                Return False
            End Try
        End Function

    End Module

End Namespace
