''' <summary>
''' Accepts TCP clients on port 12102 on every local address and wraps each socket in a
''' GameConnection kept in a shared pending list. When a connection reports login through
''' DoLoginCallback, it leaves the list and is handed to the session manager. Accepting runs as a
''' chain: each callback issues the next BeginAcceptSocket until ShutDown clears m_GameServer.
''' </summary>
Public Class GameServerListener
    Private m_GameServer As System.Net.Sockets.TcpListener
    Private Shared m_ConnectionList As List(Of GameConnection) = New List(Of GameConnection)

    Public Sub New()
        Dim EndPoint As System.Net.IPEndPoint
        EndPoint = New System.Net.IPEndPoint(Net.IPAddress.Any, 12102)
        Me.m_GameServer = New System.Net.Sockets.TcpListener(EndPoint)

        m_GameServer.Start()
        m_GameServer.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, Me)
    End Sub


    Public Shared Sub DoAcceptSocketCallback(ByVal ar As System.IAsyncResult)

        Dim Server As GameServerListener = ar.AsyncState
        If Server.m_GameServer Is Nothing Then Exit Sub
        Dim WorkSocket As System.Net.Sockets.Socket
        WorkSocket = Server.m_GameServer.EndAcceptSocket(ar)

        Dim Connection As GameConnection
        Connection = New GameConnection(WorkSocket, AddressOf DoLoginCallback)
        SyncLock m_ConnectionList
            m_ConnectionList.Add(Connection)
        End SyncLock

        Server.m_GameServer.BeginAcceptSocket(AddressOf DoAcceptSocketCallback, Server)
    End Sub

    Public Shared Sub DoLoginCallback(ByVal ar As System.IAsyncResult)
        Dim Connection As GameConnection = ar.AsyncState
        SyncLock m_ConnectionList
            m_ConnectionList.Remove(Connection)
        End SyncLock
        EcoDresserverGlobal.theApp.m_Sessions.AddMapConnection(Connection)
    End Sub

    Public Sub ShutDown()
        'Close Game Server
        Dim TMP As System.Net.Sockets.TcpListener = m_GameServer
        ' Cleared before Stop so that the accept callback fired by stopping finds Nothing and
        ' returns instead of calling EndAcceptSocket.
        m_GameServer = Nothing
        TMP.Stop()
    End Sub

End Class
