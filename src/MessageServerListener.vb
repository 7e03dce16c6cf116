''' <summary>
''' Accepts TCP connections on port 12000 of all interfaces asynchronously, re-arming the accept in
''' each callback. Each socket becomes a MessageConnection held in a shared, lock-guarded list until
''' its callback fires. That callback removes it and passes it to the session manager's
''' AddMessageConnection. ShutDown clears the listener field before stopping it, so the accept
''' callback returns early once it finds the field cleared.
''' </summary>
Public Class MessageServerListener
    '   listener
    Private m_MessageServer As System.Net.Sockets.TcpListener
    Private Shared m_ConnectionList As List(Of MessageConnection) = New List(Of MessageConnection)

    Sub New()
        Dim point = New Net.IPEndPoint(Net.IPAddress.Any, 12000)
        m_MessageServer = New System.Net.Sockets.TcpListener(point)
        m_MessageServer.Start()

        m_MessageServer.BeginAcceptSocket(New AsyncCallback(AddressOf DoAcceptSocketCallback), Me)
    End Sub

    Public Shared Sub DoAcceptSocketCallback(ar As IAsyncResult)
        Dim Server As MessageServerListener = CType(ar.AsyncState, MessageServerListener)
        If Server.m_MessageServer Is Nothing Then Return

        Dim sock As Net.Sockets.Socket = Server.m_MessageServer.EndAcceptSocket(ar)

        Dim Connection = New MessageConnection(sock, New AsyncCallback(AddressOf DoLoginCallback))
        SyncLock m_ConnectionList
            m_ConnectionList.Add(Connection)
        End SyncLock

        Server.m_MessageServer.BeginAcceptSocket(New AsyncCallback(AddressOf DoAcceptSocketCallback), Server)
    End Sub

    Public Shared Sub DoLoginCallback(ar As IAsyncResult)
        Dim Connection As MessageConnection = CType(ar.AsyncState, MessageConnection)
        SyncLock m_ConnectionList
            m_ConnectionList.Remove(Connection)
        End SyncLock
        EcoDresserverGlobal.theApp.m_Sessions.AddMessageConnection(Connection)
    End Sub

    Public Sub ShutDown()
        Dim sv As Net.Sockets.TcpListener = m_MessageServer
        m_MessageServer = Nothing
        sv.Stop()
    End Sub
End Class
