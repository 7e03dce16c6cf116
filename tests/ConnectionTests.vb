''' <summary>
''' Talks to the login and message listeners on ports 12200 and 12000 and to the game server through
''' EcoClient, and also with hand-built PacketWriter packets. It checks each answer and the
''' server-side session that GetSession finds by account name. The last test instead checks how
''' TestClientForm reads a server key sent from a local TcpListener.
''' </summary>
Public Class ConnectionTests

    <Fact>
    Public Sub LoginServerAnswersAndCreatesSession()
        NewAccount("login1")
        Dim client As New EcoClient("login1", "pw")
        Assert.Equal(0, client.LoginToLoginServer("127.0.0.1", 12200))
        Dim worlds = client.GetWorlds()
        Assert.Equal(5, worlds.Count)
        Assert.Equal({"VServer", "127.0.0.1:12000"}, worlds(4))
        ' After login, the raw requests 0x2F and 0xA (body 7) must each be answered by the next
        ' opcode with a leading Int32 of 0.
        Dim pw As New PacketWriter()
        pw.Init(&H2F)
        client.m_Login.Send(pw)
        Assert.Equal(0, client.m_Login.ReceiveUntil(&H30).ReadInt32())
        pw.Init(&HA)
        pw.WD(7)
        client.m_Login.Send(pw)
        Assert.Equal(0, client.m_Login.ReceiveUntil(&HB).ReadInt32())
        WaitFor(Function() GetSession("login1") IsNot Nothing)
        Disconnect(client)
    End Sub

    <Fact>
    Public Sub UnknownAccountIsRefused()
        TestApp.Start()
        Dim client As New EcoClient("nobody", "pw")
        Assert.NotEqual(0, client.LoginToLoginServer("127.0.0.1", 12200))
        Assert.Null(GetSession("nobody"))
        client.Close()
    End Sub

    <Fact>
    Public Sub MessageServerServesTheAccountsSlots()
        ' an older account file, whose slot 1 has 13 equipment entries
        Dim acc = NewAccount("msg1")
        acc.m_Character(1).Equip = New Integer(12) {}
        Account.Serialize(IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), "msg1.xml"), acc)
        Dim client As New EcoClient("msg1", "pw")
        client.LoginToLoginServer("127.0.0.1", 12200)
        ' The message connection is opened by hand instead of through LoginToMessageServer, so the
        ' seven packets that follow the 0x1F login can be read one by one.
        client.m_Message = New EcoClientConnection("127.0.0.1", 12000)
        client.m_Message.SendLogin(&H1F, "msg1", "pw")
        Dim ops As New List(Of Short)
        For i As Integer = 1 To 7
            ops.Add(EcoClientConnection.GetOpcode(client.m_Message.Receive()))
        Next
        Assert.Equal(New Short() {&HBF, &HBF, &HBF, &HBF, &HBF, &H28, &H29}, ops)

        ' CreateCharacter returns the server's result: a 17-character name gives -100, a
        ' one-character name -97, and slot 4 gives -1, which matches the four entries ReadSlots
        ' returns.
        Assert.Equal(-100, client.CreateCharacter(0, "12345678901234567", 0, 0))
        Assert.Equal(-97, client.CreateCharacter(0, "x", 0, 0))
        Assert.Equal(-1, client.CreateCharacter(4, "slot", 0, 0))
        Assert.Equal(0, client.CreateCharacter(1, "はなこ", 3, 1))
        ' SelectCharacter returns the map ID of the chosen slot, here 10023000, and the session
        ' then reports that character as selected.
        Assert.Equal(10023000, client.SelectCharacter(1))
        Assert.Equal("はなこ", GetSession("msg1").GetSelectedCharacter().chara_name)

        Dim pw As New PacketWriter()
        pw.Init(&HA5)
        ' Request 0xA5 carries a slot byte, then a name. Naming slot 1 and its character is
        ' answered with 0, and ReadSlots then shows all four slots empty. Slot 9 with an empty
        ' name is answered with 0xFF.
        pw.WB(1).WriteTSTR("はなこ")
        client.m_Message.Send(pw)
        Assert.Equal(0, client.m_Message.ReceiveUntil(&HA6).ReadByte())
        Assert.Equal({"", "", "", ""}, client.ReadSlots())
        pw.Init(&HA5)
        pw.WB(9).WriteTSTR("")
        client.m_Message.Send(pw)
        Assert.Equal(&HFF, client.m_Message.ReceiveUntil(&HA6).ReadByte())
        Disconnect(client)
    End Sub

    <Fact>
    Public Sub GameServerLoginJoinsTheSession()
        NewAccount("game1")
        Dim client As New EcoClient("game1", "pw")
        client.LoginToLoginServer("127.0.0.1", 12200)
        client.LoginToMessageServer("127.0.0.1", 12000)
        client.CreateCharacter(0, "game1", 0, 0)
        client.SelectCharacter(0)
        Assert.Equal(0, client.LoginToGameServer())
        WaitFor(Function() GetSession("game1").GetGameConnection() IsNot Nothing)
        Disconnect(client)

        ' no character selected: the main window's timer passes the session by
        NewAccount("game2")
        client = New EcoClient("game2", "pw")
        client.LoginToLoginServer("127.0.0.1", 12200)
        client.LoginToMessageServer("127.0.0.1", 12000)
        Assert.Equal(0, client.LoginToGameServer())
        WaitFor(Function() GetSession("game2").GetGameConnection() IsNot Nothing)
        Assert.Same(GetSession("game2"), theApp.m_Sessions.GetSession(0))
        Dim main = OpenMain("")
        Try
            ' Timer1_Tick is private, so it is invoked by reflection with a null sender and null
            ' arguments; the test passes if it returns without an exception.
            GetType(MainForm).GetMethod("Timer1_Tick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {Nothing, Nothing})
        Finally
            main.Dispose()
            Disconnect(client)
        End Try
    End Sub

    <Fact>
    Public Sub AFaultInOnePacketDoesNotEndTheConnection()
        Dim client = Connect("fault1")
        Dim pw As New PacketWriter()
        pw.Init(&H20C)
        ' Opcode 0x20C with ID 1 goes first; the reply 29 to opcode 28 afterwards shows the
        ' connection still reads packets.
        pw.WD(1)
        client.m_Game.Send(pw)
        pw.Init(28)
        client.m_Game.Send(pw)
        Assert.NotNull(client.m_Game.ReceiveUntil(29))
        Disconnect(client)
    End Sub

    <Fact>
    Public Sub TestClientReadsTheServersKey()
        Dim crypt As New Crypt
        Dim prime = crypt.GetPrime()
        ' ToByteArray is little-endian and appends a zero sign byte when the top bit is set,
        ' giving 129 bytes for a 128-byte value. ReDim Preserve to 128 drops that byte or pads
        ' shorter values with high zeros, and Reverse makes the bytes big-endian before they
        ' become text.
        Dim hex = Function(v As Numerics.BigInteger)
                      Dim b() As Byte = v.ToByteArray()
                      ReDim Preserve b(127)
                      Array.Reverse(b)
                      Return crypt.ByteArray2Text(b)
                  End Function
        ' a server key whose top bit is set
        Dim pub = Numerics.BigInteger.ModPow(2, 123456792, prime)
        Dim key As New LoginPacket.Negotiation_ServerKey With {.GenSize = 1, .Gen = "2", .PrimeSize = 256, .Prime = hex(prime), .PubSrvKeySize = 256, .PubSrvKey = hex(pub)}
        Dim expected As New Crypt
        expected.SetShareKey(expected.GetShareKey(pub, 10, prime))

        Dim server As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 13000)
        server.Start()
        Dim f As New TestClientForm
        f.Show()
        Try
            f.ConnectButton.PerformClick()
            Using s = server.AcceptSocket()
                s.Receive(New Byte(7) {})
                s.Send(key.GetBytes())
                ' m_Crypt is private, so it is read by reflection and polled until its Rijndael
                ' key equals the one expected derived from pub with exponent 10.
                Dim cryptField = GetType(TestClientForm).GetField("m_Crypt", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                WaitFor(Function() CType(cryptField.GetValue(f), Crypt).GetRijndaelKey() = expected.GetRijndaelKey())
            End Using
            Assert.Contains("SrvPub:" & hex(pub), f.MessageTextBox.Text)
        Finally
            f.Close()
            server.Stop()
        End Try
    End Sub
End Class
