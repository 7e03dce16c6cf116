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

        Dim pw As New PacketWriter()
        Dim login As New EcoClientConnection(server(0), CInt(server(1)))
        login.SendLogin(&H1F, account, password)
        If login.ReceiveUntil(&H20).ReadInt32() <> 0 Then
            Console.WriteLine("login failed")
            Return 1
        End If
        pw.Init(&H31)
        login.Send(pw)
        Dim world() As String = Nothing
        Do
            Dim p() As Byte = login.Receive()
            If EcoClientConnection.GetOpcode(p) = &H34 Then Exit Do
            If EcoClientConnection.GetOpcode(p) = &H33 Then
                Dim pr As New PacketReader(p, 4, p.Length - 4)
                Dim name As String = pr.ReadTSTR()
                Dim address() As String = pr.ReadTSTR().Split(":"c)
                If address(0) = server(0) Then world = address
            End If
        Loop

        Dim message As New EcoClientConnection(world(0), CInt(world(1)))
        message.SendLogin(&H1F, account, password)
        Dim slots As PacketReader = message.ReceiveUntil(&H28)
        slots.ReadByte()
        Dim empty As Boolean = True
        For i As Integer = 0 To 3
            If slots.ReadTSTR() <> "" Then empty = False
        Next
        If empty Then
            pw.Init(&HA0)
            pw.WB(0)
            pw.WriteTSTR(account)
            pw.WB(0).WB(0).WW(0).WB(0).WW(0)
            message.Send(pw)
            Console.WriteLine("create {0}", message.ReceiveUntil(&HA1).ReadInt32())
        End If
        pw.Init(&HA7)
        pw.WB(0)
        message.Send(pw)
        Console.WriteLine("map {0}", message.ReceiveUntil(&HA8).ReadInt32())
        pw.Init(&H32)
        pw.WB(0)
        message.Send(pw)
        Dim gs As PacketReader = message.ReceiveUntil(&H33)
        gs.ReadByte()
        Dim game As New EcoClientConnection(gs.ReadTSTR(), gs.ReadInt32())
        pw.Init(&HA)
        pw.WD(0).WD(0)
        game.Send(pw)
        game.SendLogin(&H10, account, password)
        If game.ReceiveUntil(&H11).ReadInt32() <> 0 Then
            Console.WriteLine("game login failed")
            Return 1
        End If
        pw.Init(&H1FD)
        pw.WD(0).WB(0).WB(0)
        game.Send(pw)
        pw.Init(&H11FE)
        game.Send(pw)

        Do
            Dim p() As Byte
            Try
                p = game.Receive()
            Catch ex As IO.IOException
                Continue Do
            End Try
            If p Is Nothing Then Exit Do
            Console.WriteLine("{0:X4} {1}", EcoClientConnection.GetOpcode(p), p.Length - 4)
        Loop
        Return 0
    End Function
End Module
