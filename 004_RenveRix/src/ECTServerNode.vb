Imports CalneZa
''' <summary>
''' Holds one SyneBex for a server node. Connected is set only by callers and cleared
''' by CloseCommunicationWithTheNode.
''' </summary>
Public Class ECTServerNode
    Implements IDisposable
    Private m_Connected As Boolean = False

    Property Connected() As Boolean
        Get
            Return m_Connected
        End Get
        Set(ByVal value As Boolean)
            m_Connected = value
        End Set
    End Property

    Sub New(ByVal ip As String, ByVal virtualname As String, ByVal senzalista As Boolean, ByVal debugfile As Boolean)
        MyBase.New()
        m_Pippo = ip
        m_Virtualname = virtualname
        ' The ping result is discarded and exceptions are swallowed, so the communication object
        ' is created whether or not the node answers within 500 ms.
        Try
            Using testPing = New System.Net.NetworkInformation.Ping
                Dim ris = testPing.Send(ip, 500).Status
            End Using
        Catch

        End Try
        ECTCommObj = New SyneBex(ip, senzalista, debugfile)
    End Sub

    Public ECTCommObj As SyneBex

    Function CloseCommunicationWithTheNode() As Boolean
        Dim ris As Boolean = ECTCommObj.LiberaClientEChiudiServer
        m_Connected = False
        Return ris
    End Function
    Private m_Pippo As String
    Private m_Virtualname As String

#Region "IDisposable Support"
    Private disposedValue As Boolean ' Per rilevare chiamate ridondanti

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' ECTCommObj is disposed only on the first call; later calls do nothing. Connected is not
        ' cleared here.
        If Not Me.disposedValue Then
            ECTCommObj.Dispose()
            ECTCommObj = Nothing
        End If
        Me.disposedValue = True
    End Sub

    ' Questo codice è aggiunto da Visual Basic per implementare in modo corretto il modello Disposable.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Non modificare questo codice. Inserire il codice di pulitura in Dispose(ByVal disposing As Boolean).
        Dispose(True)
    End Sub

#End Region
End Class
