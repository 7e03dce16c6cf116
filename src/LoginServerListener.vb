''' <summary>
''' Accepts TCP connections on port 12200 of all interfaces asynchronously, and each accept callback
''' re-arms the next accept. Each socket is wrapped in a LoginConnection held in a shared,
''' lock-guarded list until its login callback fires. That callback removes the connection and hands
''' it to the session manager to create a session. ShutDown clears the listener field before
''' stopping it, and the accept callback returns early when it finds the field cleared.
''' </summary>
Public Class LoginServerListener
    '   listener
    Private m_LoginServer As System.Net.Sockets.TcpListener
    Private Shared m_ConnectionList As List(Of LoginConnection) = New List(Of LoginConnection)

    Sub New()
        Dim point = New Net.IPEndPoint(Net.IPAddress.Any, 12200)


        m_LoginServer = New System.Net.Sockets.TcpListener(point)
        m_LoginServer.Start()
        m_LoginServer.BeginAcceptSocket(New AsyncCallback(AddressOf DoAcceptSocketCallback), Me)
    End Sub

    Public Shared Sub DoAcceptSocketCallback(ar As IAsyncResult)
        Dim Server As LoginServerListener = CType(ar.AsyncState, LoginServerListener)

        If Server.m_LoginServer Is Nothing Then Return

        Dim sock As Net.Sockets.Socket = Server.m_LoginServer.EndAcceptSocket(ar)

        Dim Connection = New LoginConnection(sock, New AsyncCallback(AddressOf DoLoginCallback))
        SyncLock m_ConnectionList
            m_ConnectionList.Add(Connection)
        End SyncLock

        Server.m_LoginServer.BeginAcceptSocket(New AsyncCallback(AddressOf DoAcceptSocketCallback), Server)
    End Sub

    Public Shared Sub DoLoginCallback(ar As IAsyncResult)
        Dim Connection As LoginConnection = CType(ar.AsyncState, LoginConnection)
        SyncLock m_ConnectionList
            m_ConnectionList.Remove(Connection)
        End SyncLock
        EcoDresserverGlobal.theApp.m_Sessions.CreateSession(Connection)
    End Sub

    Public Sub ShutDown()
        Dim sv As Net.Sockets.TcpListener = m_LoginServer
        m_LoginServer = Nothing
        sv.Stop()
    End Sub
End Class
