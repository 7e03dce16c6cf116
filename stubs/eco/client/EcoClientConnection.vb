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
