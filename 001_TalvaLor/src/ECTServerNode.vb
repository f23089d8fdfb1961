Public Class ECTServerNode
    Implements IDisposable
    ''' <summary>
    ''' The ping waits at most 500 ms and its outcome does not affect Connected, which stays False;
    ''' a ping exception is ignored and the communication object is still created.
    ''' </summary>
    Public Sub New(ByVal ip As String, ByVal debugfile As Boolean)

        m_Connected = False
        '   Check if the device (AC/Laptop) with server program is connected.

        Try
            Using pingSender As New System.Net.NetworkInformation.Ping()
                Dim replyStatus As System.Net.NetworkInformation.IPStatus = pingSender.Send(ip, 500).Status
            End Using
        Catch
        End Try

        '   Create class.

        ECTCommObj = New SyneBex(ip, debugfile)

    End Sub

    Public Property Connected() As Boolean
        Get
            Return m_Connected
        End Get

        Set(value As Boolean)
            m_Connected = value
        End Set
    End Property

    ''' <summary>
    ''' Connected becomes False whatever the close call returns.
    ''' </summary>
    Public Function CloseCommunicationWithTheNode() As Boolean
        Dim ret As Boolean

        ret = ECTCommObj.LiberaClientEChiudiServer

        m_Connected = False

        Return ret

    End Function

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Only the first call disposes ECTCommObj; later calls do nothing.
        If Not Me.disposedValue Then
            ECTCommObj.Dispose()
            ECTCommObj = Nothing
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(disposing As Boolean).
        Dispose(True)
    End Sub

    Dim m_Connected As Boolean

    Public ECTCommObj As SyneBex

    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti.

End Class
