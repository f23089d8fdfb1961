Imports Asap3ClassLibrary

Namespace Asap3ChannelSync
Partial Module AsapDataSync

    ''' <summary>
    ''' How an entry of the live grids was reached: read in the loop, or written once.
    ''' </summary>
    Public Enum AccessMode
        F_LoopRead
        F_WriteOnce
    End Enum

    ''' <summary>
    ''' Closes the ASAP3 client's socket, so that the listener ends that connection and waits for
    ''' the next one.
    ''' </summary>
    Public Sub CloseAsapClient()
        If Asap3Shared.TCPclient IsNot Nothing Then Asap3Shared.TCPclient.Close()
    End Sub

End Module
End Namespace
