''' <summary>
''' Serves one login-server socket: each packet handed to ProcessData is split into its Int16 length
''' and Int16 opcode, logged, and answered through Response using a single PacketWriter that Init
''' restarts for every reply. Opcode 0x0A gets 0x0B, 0x2F gets 0x30 with a status that depends on
''' m_IsReady, and 0x31 gets the world list as 0x32, a run of 0x33 entries, then 0x34. Closing ends
''' the session's account and removes the session from the application's list before the base close.
''' The LoginPacket structures convert the key-exchange fields between network and host byte order.
''' </summary>
Public Class LoginConnection
    Inherits EcoConnection

    Public m_IsReady As Boolean

    Sub New(s As Net.Sockets.Socket, callback As AsyncCallback)
        MyBase.New(s, callback)
        m_IsReady = True
        m_NoLog = True
    End Sub

    ''' <summary>
    ''' An empty override, so nothing happens on this connection when authentication completes.
    ''' </summary>
    Protected Overrides Sub CompleteAuth()
        '   何もしない
    End Sub

    Protected Overrides Sub ProcessData(PlaneSize As Integer, Data() As Byte)
        Dim reader As New PacketReader(Data)
        Dim ln As Short = reader.ReadInt16()
        Dim op As Short = reader.ReadInt16()
        Dim writer As New PacketWriter()

        ' The length field counts the bytes after itself, so ln + 2 covers the whole packet: a
        ' bare opcode has ln = 2 and dumps 4 bytes.
        PacketDumpLog("S", Data, 0, (ln + 2))

        ' Any other opcode gets no reply.
        Select Case op
            Case &HA
                writer.Init(&HB)
                writer.Write(0)
                Response(writer)

            Case &H2F   'ECO2013
                writer.Init(&H30)
                ' m_IsReady is public and the constructor sets it True, so this answers all zeros
                ' unless other code clears the flag.
                If (Not m_IsReady) Then
                    writer.WriteHex("ff ff ff fe")
                Else
                    writer.WriteHex("00 00 00 00")
                End If

                Response(writer)

            ' Order matters: a client reads up to 0x32, takes every 0x33 as a name and host:port
            ' pair, and stops at 0x34.
            Case &H31   'ECO2013
                writer.Init(&H32)
                Response(writer)

                writer.Init(&H33)
                writer.WriteTSTR("Lupinus" + vbNullChar)
                writer.WriteTSTR("211.13.228.129:12000" + vbNullChar)
                Response(writer)

                writer.Init(&H33)
                writer.WriteTSTR("Clover" + vbNullChar)
                writer.WriteTSTR("211.13.228.145:12000" + vbNullChar)
                Response(writer)

                writer.Init(&H33)
                writer.WriteTSTR("Freesia" + vbNullChar)
                writer.WriteTSTR("211.13.228.161:12000" + vbNullChar)
                Response(writer)

                writer.Init(&H33)
                writer.WriteTSTR("Zinnia" + vbNullChar)
                writer.WriteTSTR("211.13.228.177:12000" + vbNullChar)
                Response(writer)

                writer.Init(&H33)
                writer.WriteTSTR("VServer" + vbNullChar)
                writer.WriteTSTR("127.0.0.1:12000" + vbNullChar)
                Response(writer)

                writer.Init(&H34)
                Response(writer)
        End Select
    End Sub

    Public Overrides Sub CloseConnection()
        ' The session leaves the application's session list before the socket closes, and tests
        ' wait for exactly that removal.
        m_Session.CloseAccount()
        EcoDresserverGlobal.theApp.m_Sessions.Remove(m_Session)
        MyBase.CloseConnection()
    End Sub
End Class

Namespace LoginPacket
    Structure Negotiation_Start
        Dim Key1 As Integer
        Dim Key2 As Integer

        Public Sub FromBytes(ByVal data As Byte())
            ' Reads two big-endian Int32 values at offsets 0 and 4; fewer than 8 bytes makes
            ' BitConverter throw.
            Key1 = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(data, &H0))
            Key2 = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(data, &H4))
        End Sub
    End Structure

    Structure Negotiation_ServerKey
        Dim Key1 As Integer
        Dim GenSize As Integer
        Dim Gen As String
        Dim PrimeSize As Integer
        Dim Prime As String
        Dim PubSrvKeySize As Integer
        Dim PubSrvKey As String

        Public Function GetBytes() As Byte()
            ' The buffer has a fixed size of 529 bytes: 4 + 4 + a 1-byte Gen + 4 + a 256-byte
            ' Prime + 4 + a 256-byte key. This is why a client reads the prime at offset 13 and
            ' the key at 273. A MemoryStream over a fixed array cannot grow, so longer strings
            ' throw, and shorter ones leave zero bytes at the end.
            Dim Buffer(0 To 528) As Byte
            Dim ms As System.IO.Stream = New System.IO.MemoryStream(Buffer)
            Dim wtr As System.IO.BinaryWriter = New System.IO.BinaryWriter(ms)
            wtr.Write(System.Net.IPAddress.HostToNetworkOrder(Key1))
            wtr.Write(System.Net.IPAddress.HostToNetworkOrder(GenSize))
            wtr.Write(System.Text.Encoding.ASCII.GetBytes(Gen))
            wtr.Write(System.Net.IPAddress.HostToNetworkOrder(PrimeSize))
            wtr.Write(System.Text.Encoding.ASCII.GetBytes(Prime))
            wtr.Write(System.Net.IPAddress.HostToNetworkOrder(PubSrvKeySize))
            wtr.Write(System.Text.Encoding.ASCII.GetBytes(PubSrvKey))
            Return Buffer
        End Function

    End Structure

    Structure Negotiation_ClientKey
        Dim PubCliKeySize As Integer
        Dim PubCliKey As String

        Public Sub FromBytes(ByVal data As Byte())
            PubCliKeySize = System.Net.IPAddress.NetworkToHostOrder(BitConverter.ToInt32(data, 0))
            ' Clamps the declared size to what the data holds. With 260 bytes, a size of 256 reads
            ' 256 bytes, a size of 1000 also reads 256, and a negative size reads 0.
            Dim keyLength As Integer = Math.Min(Math.Max(PubCliKeySize, 0), Math.Max(data.Length - 4, 0))
            PubCliKey = System.Text.Encoding.ASCII.GetString(data, 4, keyLength)
        End Sub

    End Structure
End Namespace
