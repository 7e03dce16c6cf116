' Stand-in for the ECO game client's side of a connection (part of the eco.exe stand-in, also
' used by the tests): the key exchange, then frames of [cipher length][plain length][cipher]
' holding packets of [Int16 length][Int16 opcode][payload].
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics

Public Class EcoClientConnection
    Private m_Client As TcpClient
    Private m_Stream As NetworkStream
    Private m_Crypt As New Crypt
    Private m_Packets As New Queue(Of Byte())

    Public Sub New(ByVal host As String, ByVal port As Integer)
        m_Client = New TcpClient(host, port)
        m_Client.ReceiveTimeout = 10000
        m_Stream = m_Client.GetStream()

        Dim pw As New PacketWriter()
        pw.Write(0)
        pw.Write(&H10)
        m_Stream.Write(pw.ToArray(), 0, 8)

        Dim key() As Byte = ReadBytes(529)
        Dim prime As BigInteger = FromHex(Text.Encoding.ASCII.GetString(key, 13, 256))
        Dim serverKey As BigInteger = FromHex(Text.Encoding.ASCII.GetString(key, 273, 256))
        Dim priv As BigInteger = m_Crypt.GetPrivateKey()
        Dim pub() As Byte = BigInteger.ModPow(2, priv, prime).ToByteArray()
        ReDim Preserve pub(127)
        Array.Reverse(pub)
        pw = New PacketWriter()
        pw.Write(256)
        pw.Write(Text.Encoding.ASCII.GetBytes(m_Crypt.ByteArray2Text(pub)))
        m_Stream.Write(pw.ToArray(), 0, 260)
        m_Crypt.SetShareKey(m_Crypt.GetShareKey(serverKey, priv, prime))
    End Sub

    Private Function FromHex(ByVal t As String) As BigInteger
        Dim b() As Byte = m_Crypt.Text2ByteArray(t)
        Array.Reverse(b)
        ReDim Preserve b(b.Length)
        Return New BigInteger(b)
    End Function

    Private Function ReadBytes(ByVal size As Integer) As Byte()
        Dim b(size - 1) As Byte
        Dim pos As Integer = 0
        While pos < size
            Dim n As Integer = m_Stream.Read(b, pos, size - pos)
            If n = 0 Then Return Nothing
            pos += n
        End While
        Return b
    End Function

    ''' <summary>1パケットを1フレームで送る</summary>
    Public Sub Send(ByVal pw As PacketWriter)
        Dim plain() As Byte = pw.GetStream().ToArray()
        Dim padded(((plain.Length + 15) \ 16) * 16 - 1) As Byte
        Array.Copy(plain, padded, plain.Length)
        Dim cipher() As Byte = m_Crypt.Encode(padded, 0, padded.Length)
        Dim frame As New PacketWriter()
        frame.Write(cipher.Length)
        frame.Write(plain.Length)
        frame.Write(cipher)
        m_Stream.Write(frame.ToArray(), 0, 8 + cipher.Length)
    End Sub

    ''' <summary>次のパケット(長さ、オペコード、本体)。切断されたらNothing</summary>
    Public Function Receive() As Byte()
        While m_Packets.Count = 0
            Dim head() As Byte = ReadBytes(8)
            If head Is Nothing Then Return Nothing
            Dim hr As New PacketReader(head)
            Dim cipherLength As Integer = hr.ReadInt32()
            Dim plainLength As Integer = hr.ReadInt32()
            Dim plain() As Byte = m_Crypt.Decode(ReadBytes(cipherLength), 0, cipherLength)
            Dim pos As Integer = 0
            While pos < plainLength
                Dim packet(plain(pos) * 256 + plain(pos + 1) + 1) As Byte
                Array.Copy(plain, pos, packet, 0, packet.Length)
                m_Packets.Enqueue(packet)
                pos += packet.Length
            End While
        End While
        Return m_Packets.Dequeue()
    End Function

    ''' <summary>指定のオペコードのパケットまで読み、その本体のReaderを返す</summary>
    Public Function ReceiveUntil(ByVal op As Short) As PacketReader
        Do
            Dim p() As Byte = Receive()
            If p Is Nothing Then Return Nothing
            If GetOpcode(p) = op Then Return New PacketReader(p, 4, p.Length - 4)
        Loop
    End Function

    Public Shared Function GetOpcode(ByVal packet() As Byte) As Short
        Return CShort(packet(2)) << 8 Or packet(3)
    End Function

    ''' <summary>ログイン(0x1F)/ゲームサーバーのログイン(0x10)</summary>
    Public Sub SendLogin(ByVal op As Short, ByVal account As String, ByVal password As String)
        Dim pw As New PacketWriter()
        pw.Init(op)
        pw.WriteTSTR(account)
        pw.WriteTSTR(password)
        Send(pw)
    End Sub

    Public Sub Close()
        m_Client.Close()
    End Sub
End Class

''' <summary>
''' The client's way through the three servers, step by step.
''' </summary>
Public Class EcoClient
    Public m_Login As EcoClientConnection
    Public m_Message As EcoClientConnection
    Public m_Game As EcoClientConnection
    Public m_Account As String
    Public m_Password As String

    Public Sub New(ByVal account As String, ByVal password As String)
        m_Account = account
        m_Password = password
    End Sub

    ''' <summary>Login server: 0x1F → 0x20 (0 when the account exists)</summary>
    Public Function LoginToLoginServer(ByVal host As String, ByVal port As Integer) As Integer
        m_Login = New EcoClientConnection(host, port)
        m_Login.SendLogin(&H1F, m_Account, m_Password)
        Return m_Login.ReceiveUntil(&H20).ReadInt32()
    End Function

    ''' <summary>World list: 0x31 → 0x32, 0x33 (name, host:port) ..., 0x34</summary>
    Public Function GetWorlds() As List(Of String())
        Dim pw As New PacketWriter()
        pw.Init(&H31)
        m_Login.Send(pw)
        Dim worlds As New List(Of String())
        m_Login.ReceiveUntil(&H32)
        Do
            Dim p() As Byte = m_Login.Receive()
            If EcoClientConnection.GetOpcode(p) = &H34 Then Return worlds
            Dim pr As New PacketReader(p, 4, p.Length - 4)
            worlds.Add(New String() {pr.ReadTSTR(), pr.ReadTSTR()})
        Loop
    End Function

    ''' <summary>Message server login: the names of the four slots from 0x28</summary>
    Public Function LoginToMessageServer(ByVal host As String, ByVal port As Integer) As String()
        m_Message = New EcoClientConnection(host, port)
        m_Message.SendLogin(&H1F, m_Account, m_Password)
        Return ReadSlots()
    End Function

    Public Function ReadSlots() As String()
        Dim slots As PacketReader = m_Message.ReceiveUntil(&H28)
        Dim names(slots.ReadByte() - 1) As String
        For i As Integer = 0 To names.Length - 1
            names(i) = slots.ReadTSTR()
        Next
        Return names
    End Function

    ''' <summary>0xA0 → 0xA1 with the result</summary>
    Public Function CreateCharacter(ByVal slot As Byte, ByVal name As String, ByVal race As Byte, ByVal sex As Byte) As Integer
        Dim pw As New PacketWriter()
        pw.Init(&HA0)
        pw.WB(slot)
        pw.WriteTSTR(name)
        pw.WB(race).WB(sex).WW(0).WB(0).WW(0)
        m_Message.Send(pw)
        Return m_Message.ReceiveUntil(&HA1).ReadInt32()
    End Function

    ''' <summary>0xA7 → 0xA8 with the map id</summary>
    Public Function SelectCharacter(ByVal slot As Byte) As Integer
        Dim pw As New PacketWriter()
        pw.Init(&HA7)
        pw.WB(slot)
        m_Message.Send(pw)
        Return m_Message.ReceiveUntil(&HA8).ReadInt32()
    End Function

    ''' <summary>0x32 → 0x33 with the game server, then its login: 0x0A → 11, 15; 0x10 → 0x11</summary>
    Public Function LoginToGameServer() As Integer
        Dim pw As New PacketWriter()
        pw.Init(&H32)
        pw.WB(0)
        m_Message.Send(pw)
        Dim gs As PacketReader = m_Message.ReceiveUntil(&H33)
        gs.ReadByte()
        m_Game = New EcoClientConnection(gs.ReadTSTR(), gs.ReadInt32())
        pw.Init(&HA)
        pw.WD(0).WD(0)
        m_Game.Send(pw)
        m_Game.ReceiveUntil(11)
        m_Game.ReceiveUntil(15)
        m_Game.SendLogin(&H10, m_Account, m_Password)
        Return m_Game.ReceiveUntil(&H11).ReadInt32()
    End Function

    ''' <summary>As a client entering a map: 0x1FD, 0x11FE</summary>
    Public Sub EnterMap()
        Dim pw As New PacketWriter()
        pw.Init(&H1FD)
        pw.WD(0).WB(0).WB(0)
        m_Game.Send(pw)
        pw.Init(&H11FE)
        m_Game.Send(pw)
    End Sub

    Public Sub Close()
        For Each c In {m_Game, m_Message, m_Login}
            If c IsNot Nothing Then c.Close()
        Next
    End Sub
End Class
