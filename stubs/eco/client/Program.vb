' Stand-in for the ECO game client (eco.exe). Started as "eco.exe /launch -u:<account> -p:<hash>",
' it reads server.lst beside itself, logs in to the login server, takes the world list, logs in to
' the message server of the world on this machine, creates a character in slot 0 when all slots
' are empty, selects it, logs in to the game server, enters the map (0x1FD, 0x11FE) and prints one
' line per packet it receives until the server closes the connection.
Module Program

    Function Main(ByVal args() As String) As Integer
        Dim account As String = "", password As String = ""
        For Each a In args
            If a.StartsWith("-u:") Then account = a.Substring(3)
            If a.StartsWith("-p:") Then password = a.Substring(3)
        Next
        Dim lst As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server.lst"))
        Dim server() As String = lst.Split(","c)(1).Split(":"c)

        Dim client As New EcoClient(account, password)
        If client.LoginToLoginServer(server(0), CInt(server(1))) <> 0 Then
            Console.WriteLine("login failed")
            Return 1
        End If
        Dim world() As String = client.GetWorlds().First(Function(w) w(1).StartsWith(server(0) & ":"))(1).Split(":"c)
        If client.LoginToMessageServer(world(0), CInt(world(1))).All(Function(n) n = "") Then
            Console.WriteLine("create {0}", client.CreateCharacter(0, account, 0, 0))
        End If
        Console.WriteLine("map {0}", client.SelectCharacter(0))
        If client.LoginToGameServer() <> 0 Then
            Console.WriteLine("game login failed")
            Return 1
        End If
        client.EnterMap()

        Do
            Dim p() As Byte
            Try
                p = client.m_Game.Receive()
            Catch ex As IO.IOException
                Continue Do
            End Try
            If p Is Nothing Then Exit Do
            Console.WriteLine("{0:X4} {1}", EcoClientConnection.GetOpcode(p), p.Length - 4)
        Loop
        Return 0
    End Function
End Module
