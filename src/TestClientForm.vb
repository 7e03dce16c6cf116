' Connects to a local TCP server, sends an opening message, then parses the server's
' Diffie-Hellman style reply (a prime and a server public value, both as hex text) and derives a
' shared key through Crypt. ConnectButton_Click opens the socket and starts the asynchronous
' receive loop. DoReceiveCallback runs off the UI thread: it shows the bytes in MessageTextBox
' through Invoke, decodes the key fields with Text2ByteArray, and re-arms BeginReceive. The form
' instance travels as the async state, and every receive fills the shared m_RecieveBuffer from
' offset 0.
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics

Public Class TestClientForm
    Private m_TcpClient As TcpClient
    Private m_RecieveBuffer(4096 - 1) As Byte
    Private m_RecieveSize As Integer

    Private m_Crypt As New Crypt

    Private Sub ConnectButton_Click(sender As Object, e As EventArgs) Handles ConnectButton.Click
        m_TcpClient = New TcpClient()
        m_TcpClient.Connect(New IPEndPoint(IPAddress.Parse("127.0.0.1"), 13000))
        ' The callback is Shared, so the form is passed as the async state to give it access to
        ' the fields.
        m_TcpClient.Client.BeginReceive(m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, Me)

        ' An eight-byte message, zero except for the last byte.
        Dim SendData(7) As Byte
        SendData(7) = &H10
        m_TcpClient.Client.Send(SendData)
    End Sub

    Private Sub SendButton_Click(sender As Object, e As EventArgs) Handles SendButton.Click

    End Sub

    Public Shared Sub DoReceiveCallback(ByVal ar As IAsyncResult)
        Dim ClientForm = CType(ar.AsyncState, TestClientForm)
        ' FormClosing clears m_TcpClient before closing the socket, so a callback that completes
        ' after the close stops here without calling EndReceive.
        If ClientForm.m_TcpClient Is Nothing Then Return
        Dim bytesRead As Integer = ClientForm.m_TcpClient.Client.EndReceive(ar)
        ' Zero bytes means the peer closed the connection; no new receive is armed, which ends the
        ' loop.
        If bytesRead = 0 Then
            ClientForm.m_TcpClient.Client.Close()
            Return
        End If

        Dim sb As New System.Text.StringBuilder(64)
        ' Only the first 64 bytes are shown, each as two hex digits and a space.
        For i = 0 To bytesRead - 1
            If i >= 64 Then Exit For
            sb.AppendFormat("{0:X2} ", ClientForm.m_RecieveBuffer(i))
        Next

        Dim stCallback = New SetTextDelegate(AddressOf ClientForm.SetMessageText)
        ' The callback runs off the UI thread, so the text box is updated through Invoke.
        ClientForm.MessageTextBox.Invoke(stCallback, {DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss.fff ") + sb.ToString + vbNewLine})

#Region "サーバーキーの解析 Prime,Gen,Pub"
        Dim tmp() As Byte, con As BigInteger
        Dim svkey, svpub As BigInteger
        Dim k As LoginPacket.Negotiation_ServerKey

        ' 273 bytes is the shortest read that reaches the key-size field at offsets 269–272; a
        ' shorter read is dropped and receiving restarts.
        If bytesRead < 273 Then
            ClientForm.m_TcpClient.Client.BeginReceive(ClientForm.m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, ClientForm)
            Return
        End If

        ' Header fields are big-endian 32-bit integers, converted with NetworkToHostOrder: Key1 at
        ' 0, GenSize at 4, a one-character generator at 8, PrimeSize at 9, and the prime text from
        ' 13.
        k.Key1 = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(ClientForm.m_RecieveBuffer, 0))
        k.GenSize = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(ClientForm.m_RecieveBuffer, 4))
        k.Gen = System.Text.Encoding.ASCII.GetString(ClientForm.m_RecieveBuffer, 8, 1)

        k.PrimeSize = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(ClientForm.m_RecieveBuffer, 9))
        ' Rejects a negative size or one that runs past the bytes read, either of which would make
        ' Array.Copy throw.
        If k.PrimeSize < 0 OrElse k.PrimeSize > bytesRead - 13 Then
            ClientForm.m_TcpClient.Client.BeginReceive(ClientForm.m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, ClientForm)
            Return
        End If
        ReDim tmp(k.PrimeSize - 1)
        Array.Copy(ClientForm.m_RecieveBuffer, 13, tmp, 0, k.PrimeSize)
        k.Prime = System.Text.Encoding.ASCII.GetString(tmp)
        ' Text2ByteArray yields big-endian bytes, and Reverse makes them little-endian for
        ' BigInteger: "0102" gives {1,2}, which reverses to {2,1}.
        tmp = ClientForm.Text2ByteArray(k.Prime)
        Array.Reverse(tmp)
        ClientForm.MessageTextBox.Invoke(stCallback, {"Prime:" + k.Prime + vbNewLine})

        ' One extra zero byte on top keeps the sign bit clear, so {2,1,0} reads as 258 and not as
        ' a negative number.
        ReDim Preserve tmp(tmp.Length)
        tmp(tmp.Length - 1) = 0
        svkey = New BigInteger(tmp)

        ' The key size is read at the fixed offset 269 whatever PrimeSize is, and the key text
        ' starts at 273.
        k.PubSrvKeySize = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(ClientForm.m_RecieveBuffer, 269))
        If k.PubSrvKeySize < 0 OrElse k.PubSrvKeySize > bytesRead - 273 Then
            ClientForm.m_TcpClient.Client.BeginReceive(ClientForm.m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, ClientForm)
            Return
        End If
        k.PubSrvKey = System.Text.Encoding.ASCII.GetString(ClientForm.m_RecieveBuffer, 273, k.PubSrvKeySize)
        tmp = ClientForm.Text2ByteArray(k.PubSrvKey)
        ' The key is as long as the prime: PrimeSize hex characters, i.e. PrimeSize / 2 bytes.
        If tmp.Length < k.PrimeSize \ 2 Then
            ClientForm.m_TcpClient.Client.BeginReceive(ClientForm.m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, ClientForm)
            Return
        End If
        Array.Reverse(tmp)
        ClientForm.MessageTextBox.Invoke(stCallback, {"SrvPub:" + k.PubSrvKey + vbNewLine})
        ' A zero byte on top, as for the prime, so the key never reads as negative.
        ReDim Preserve tmp(tmp.Length)
        svpub = New BigInteger(tmp)

#End Region
#Region "DH鍵を自分で作成してテスト"
        ' A fixed generator of 2 and a private exponent of 10, so con is 2^10 mod prime, which is
        ' 1024 for any prime above 1024.
        Dim G As New BigInteger(2)
        Dim C As New BigInteger(10)

        con = BigInteger.ModPow(G, C, svkey)
        Dim clientkey = BigInteger.ModPow(svpub, C, svkey)

#End Region


        ' Takes the same inputs as clientkey above: the server public value, the private exponent
        ' and the prime.
        Dim SharedKey = ClientForm.m_Crypt.GetShareKey(svpub, C, svkey)
        ClientForm.m_Crypt.SetShareKey(SharedKey)

        Dim data = ClientForm.m_Crypt.Encode(System.Text.Encoding.ASCII.GetBytes("0123456789ABCDEF"), 0, 16)

        ' Re-arms the receive, so the next message lands at offset 0 of the same buffer.
        ClientForm.m_TcpClient.Client.BeginReceive(ClientForm.m_RecieveBuffer, 0, 4096, SocketFlags.None, AddressOf DoReceiveCallback, ClientForm)
    End Sub
    Private Sub TestClientForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim tcpClient = m_TcpClient
        m_TcpClient = Nothing
        If tcpClient IsNot Nothing Then tcpClient.Close()
    End Sub

    ''' <summary>
    ''' Matches SetMessageText, so that method can be passed to Invoke.
    ''' </summary>
    Public Delegate Sub SetTextDelegate(t As String)

    Private Sub SetMessageText(message As String)
        MessageTextBox.Text += message
    End Sub


    ''' <summary>
    ''' Turns each pair of hex digits into one byte, so "1A2B" gives {&amp;H1A, &amp;H2B}; an odd
    ''' final digit is dropped, and a non-hex pair makes CByte throw.
    ''' </summary>
    Private Function Text2ByteArray(t As String) As Byte()
        Dim tmp As Byte()
        ReDim tmp(Len(t) \ 2 - 1)
        Dim i As Integer
        For i = 0 To Len(t) \ 2 - 1
            tmp(i) = CByte("&H" & t.Substring(i * 2, 2))
        Next i
        Return tmp
    End Function

End Class
