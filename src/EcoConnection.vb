Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Numerics

''' <summary>
''' ログイン/メッセージ/ゲームサーバー共通の接続
''' 鍵交換の後は[暗号長(Int32)][平文長(Int32)][暗号]のフレームで送受信する
''' </summary>
Public MustInherit Class EcoConnection

    ''' <summary>
    ''' Advances Wait_Start, Wait_ClientKey, Wait_Login, Login_Complete; ProcessReceived cuts the
    ''' next message by the current state.
    ''' </summary>
    Public Enum NegotiationState_E
        Wait_Start
        Wait_ClientKey
        Wait_Login
        Login_Complete
    End Enum

    Protected m_Socket As Socket
    Private m_Callback As AsyncCallback
    Protected m_Crypt As New Crypt
    Protected m_NegotiationState As NegotiationState_E
    Protected m_Session As Session
    Protected m_NoLog As Boolean
    ''' <summary>
    ''' When False, a successful login gets no 0x20 reply; a failed one always does.
    ''' </summary>
    Protected m_R0020Append As Boolean
    ''' <summary>ProcessLogin中は先頭に受信フレーム</summary>
    Protected m_RecieveBuffer() As Byte

    Private m_Account As Account
    Private m_Prime As BigInteger
    Private m_PrivateKey As BigInteger
    Private m_ReadBuffer(4096 - 1) As Byte
    Private m_Pending As New MemoryStream
    ''' <summary>
    ''' Per thread, so batches gathered on different threads never mix.
    ''' </summary>
    Private m_Bulk As New Threading.ThreadLocal(Of MemoryStream)
    Private m_SendLock As New Object
    Private m_Closed As Boolean

    Public Sub New(ByVal s As Socket, ByVal callback As AsyncCallback)
        m_Socket = s
        m_Callback = callback
        m_R0020Append = True
        m_NegotiationState = NegotiationState_E.Wait_Start
        m_Socket.BeginReceive(m_ReadBuffer, 0, m_ReadBuffer.Length, SocketFlags.None, AddressOf DoReceiveCallback, Me)
    End Sub

    ''' <summary>
    ''' PlaneSize is the plain length from the frame header; Data is Crypt.Decode's output for the
    ''' whole cipher part.
    ''' </summary>
    Protected MustOverride Sub ProcessData(ByVal PlaneSize As Integer, ByVal Data() As Byte)

    Protected Overridable Sub CompleteAuth()
    End Sub

    Public Overridable Sub SetSession(ByVal value As Session)
        m_Session = value
    End Sub

    Public Function GetAccount() As Account
        Return m_Account
    End Function

    ''' <summary>
    ''' Only the first call closes the socket; once the flag is set, SendRaw sends nothing.
    ''' </summary>
    Public Overridable Sub CloseConnection()
        SyncLock m_SendLock
            If m_Closed Then Return
            m_Closed = True
        End SyncLock
        m_Socket.Close()
    End Sub

    Private Shared Sub DoReceiveCallback(ByVal ar As IAsyncResult)
        Dim c As EcoConnection = CType(ar.AsyncState, EcoConnection)
        Dim size As Integer = 0
        Try
            ' A failed receive leaves size 0 and is handled as a disconnect.
            size = c.m_Socket.EndReceive(ar)
        Catch ex As Exception
        End Try

        If size = 0 Then
            '切断された
            If c.m_Closed Then Return
            ' Only a logged-in connection runs the overridable CloseConnection; earlier ones just
            ' close the socket and leave m_Closed False.
            If c.m_NegotiationState = NegotiationState_E.Login_Complete Then
                c.CloseConnection()
            Else
                c.m_Socket.Close()
            End If
            Return
        End If

        c.m_Pending.Write(c.m_ReadBuffer, 0, size)
        Try
            c.ProcessReceived()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' Errors outside ProcessFrame close the socket and stop receiving.
            c.m_Socket.Close()
            Return
        End Try

        Try
            ' Re-armed only after processing, so one connection's data is handled by one callback
            ' at a time, in order.
            c.m_Socket.BeginReceive(c.m_ReadBuffer, 0, c.m_ReadBuffer.Length, SocketFlags.None, AddressOf DoReceiveCallback, c)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' 受信済みのデータから完結したメッセージを順に処理する
    ''' </summary>
    Private Sub ProcessReceived()
        ' Each pass consumes one complete message; a message can change the state, so the next one
        ' in the buffer is cut by the new state.
        Dim buf() As Byte = m_Pending.ToArray()
        Dim pos As Integer = 0
        Do
            Dim used As Integer = 0
            Dim rest As Integer = buf.Length - pos
            Select Case m_NegotiationState
                Case NegotiationState_E.Wait_Start
                    If rest >= 8 Then
                        used = 8
                        SendServerKey()
                        m_NegotiationState = NegotiationState_E.Wait_ClientKey
                    End If
                Case NegotiationState_E.Wait_ClientKey
                    ' An Int32 key length comes first, then that many hex characters: length 256
                    ' needs 260 bytes, and fewer waits for more data.
                    If rest >= 4 AndAlso rest >= 4 + ReadInt32(buf, pos) Then
                        used = 4 + ReadInt32(buf, pos)
                        Dim k As New LoginPacket.Negotiation_ClientKey
                        Dim data(used - 1) As Byte
                        Array.Copy(buf, pos, data, 0, used)
                        k.FromBytes(data)
                        ' Needs the private key and prime kept by SendServerKey.
                        m_Crypt.SetShareKey(m_Crypt.GetShareKey(FromHex(k.PubCliKey), m_PrivateKey, m_Prime))
                        m_NegotiationState = NegotiationState_E.Wait_Login
                    End If
                Case Else
                    ' Example: 20 bytes pending with cipher length 16 need 8 + 16 = 24, so used
                    ' stays 0 and all 20 bytes wait for the next receive.
                    If rest >= 8 AndAlso rest >= 8 + ReadInt32(buf, pos) Then
                        used = 8 + ReadInt32(buf, pos)
                        Dim frame(used - 1) As Byte
                        Array.Copy(buf, pos, frame, 0, used)
                        ProcessFrame(frame)
                    End If
            End Select
            If used = 0 OrElse m_Closed Then Exit Do
            pos += used
        Loop
        m_Pending = New MemoryStream
        ' The unconsumed tail starts the next message; after close it is dropped.
        If Not m_Closed Then m_Pending.Write(buf, pos, buf.Length - pos)
    End Sub

    Private Sub ProcessFrame(ByVal frame() As Byte)
        Try
            ' Frames before login go to ProcessLogin, which ignores opcodes other than 0x1F.
            If m_NegotiationState <> NegotiationState_E.Login_Complete Then
                m_RecieveBuffer = frame
                ProcessLogin()
                If m_NegotiationState = NegotiationState_E.Login_Complete Then
                    ' Runs once, on the frame that completes login; later frames take the Else
                    ' branch.
                    m_Callback(New LoginResult(Me))
                    CompleteAuth()
                End If
            Else
                Dim plain() As Byte = m_Crypt.Decode(frame, 8, frame.Length - 8)
                ProcessData(ReadInt32(frame, 4), plain)
            End If
        Catch ex As Exception
            ' Errors in one frame are only traced; the connection stays open.
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' ログインサーバー/メッセージサーバーのログイン(0x1F → 0x20)
    ''' </summary>
    Protected Overridable Sub ProcessLogin()
        Dim length As Integer = ReadInt32(m_RecieveBuffer, 0)
        Dim pr As New PacketReader(m_Crypt.Decode(m_RecieveBuffer, 8, length))
        pr.ReadInt16()
        ' Any other opcode keeps Wait_Login, so the client can try again.
        If pr.ReadInt16() <> &H1F Then Return

        Dim result As Integer = PrepareAccount(pr)
        ' Failure is always answered; success only when m_R0020Append is True.
        If m_R0020Append OrElse result <> 0 Then
            Dim pw As New PacketWriter()
            pw.Init(&H20)
            pw.Write(result)
            Response(pw)
        End If
        If result = 0 Then
            m_NegotiationState = NegotiationState_E.Login_Complete
        End If
    End Sub

    ''' <summary>
    ''' アカウント名とパスワードを読み、Account/アカウント名.xmlを読み込む
    ''' 0:成功 それ以外:アカウントなし
    ''' </summary>
    Protected Function PrepareAccount(ByVal pr As PacketReader) As Integer
        Dim name As String = pr.ReadTSTR()
        Dim password As String = pr.ReadTSTR()
        ' Same path AccountForm writes; -1 when the file is missing or Account.Deserialize gives
        ' Nothing.
        Dim path As String = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), name & ".xml")
        If Not File.Exists(path) Then Return -1
        m_Account = Account.Deserialize(path)
        If m_Account Is Nothing Then Return -1
        Return 0
    End Function

    Private Sub SendServerKey()
        Dim k As New LoginPacket.Negotiation_ServerKey
        m_Prime = m_Crypt.GetPrime()
        m_PrivateKey = m_Crypt.GetPrivateKey()
        k.Key1 = 0
        k.GenSize = 1
        k.Gen = "2"
        k.PrimeSize = 256
        k.Prime = ToHex(m_Prime)
        k.PubSrvKeySize = 256
        k.PubSrvKey = ToHex(m_Crypt.GetPublicKey(New BigInteger(2), m_PrivateKey, m_Prime))
        ' Sent raw, without a frame or encryption: 4 + 4 + 1 + 4 + 256 + 4 + 256 = 529 bytes.
        SendRaw(k.GetBytes())
    End Sub

    ''' <summary>
    ''' 128バイト(16進256桁)の大文字16進表記
    ''' </summary>
    Private Function ToHex(ByVal v As BigInteger) As String
        ' ToByteArray is little-endian and may add a zero sign byte; ReDim to 128 pads zeros or
        ' drops that byte, and the reverse makes it big-endian. Example: 0x80 gives {80, 00} and
        ' ends as 127 zero bytes then 80.
        Dim b() As Byte = v.ToByteArray()
        ReDim Preserve b(127)
        Array.Reverse(b)
        Return m_Crypt.ByteArray2Text(b)
    End Function

    Private Function FromHex(ByVal t As String) As BigInteger
        Dim b() As Byte = m_Crypt.Text2ByteArray(t)
        Array.Reverse(b)
        ' Appends a zero high byte so the value reads as positive: FF gives {FF, 00}, which is 255
        ' rather than -1.
        ReDim Preserve b(b.Length)
        Return New BigInteger(b)
    End Function

    Private Shared Function ReadInt32(ByVal b() As Byte, ByVal index As Integer) As Integer
        Return IPAddress.NetworkToHostOrder(BitConverter.ToInt32(b, index))
    End Function

    ''' <summary>
    ''' パケットを1フレームで送信する
    ''' </summary>
    Protected Sub Response(ByVal pw As PacketWriter)
        ' One packet per frame; the Bulk methods put several packets in one frame.
        SendFrame(pw.GetStream().ToArray())
    End Sub

    Protected Sub BulkInit()
        ' Must run on the same thread before BulkResponse, or m_Bulk.Value is Nothing.
        m_Bulk.Value = New MemoryStream
    End Sub

    Protected Sub BulkResponse(ByVal pw As PacketWriter)
        Dim b() As Byte = pw.GetStream().ToArray()
        m_Bulk.Value.Write(b, 0, b.Length)
    End Sub

    Protected Sub BulkFlush()
        ' An empty batch sends nothing; the batch is reset either way.
        If m_Bulk.Value.Length > 0 Then SendFrame(m_Bulk.Value.ToArray())
        m_Bulk.Value = New MemoryStream
    End Sub

    Private Sub SendFrame(ByVal plain() As Byte)
        PacketDumpLog("R", plain, 0, plain.Length)
        ' Pads to a multiple of 16 with zeros: a 21-byte packet becomes 32 bytes, while the header
        ' still says 21.
        Dim padded(((plain.Length + 15) \ 16) * 16 - 1) As Byte
        Array.Copy(plain, padded, plain.Length)
        Dim pw As New PacketWriter()
        ' Encoding and sending share one lock, so concurrent frames go out whole and in encoding
        ' order; SendRaw re-enters the lock, which Monitor allows.
        SyncLock m_SendLock
            Dim cipher() As Byte = m_Crypt.Encode(padded, 0, padded.Length)
            pw.Write(cipher.Length)
            pw.Write(plain.Length)
            pw.Write(cipher)
            SendRaw(pw.ToArray())
        End SyncLock
    End Sub

    Private Sub SendRaw(ByVal b() As Byte)
        SyncLock m_SendLock
            ' Send errors are traced, not thrown.
            If m_Closed Then Return
            Try
                m_Socket.Send(b)
            Catch ex As Exception
                Trace.WriteLine(ex.Message)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' S:クライアントから受信 R:応答
    ''' </summary>
    Protected Sub PacketDumpLog(ByVal direction As String, ByVal data() As Byte, ByVal start As Integer, ByVal length As Integer)
        ' Writes the direction and each byte as two hex digits to Debug output, stopping at the
        ' array's end.
        If m_NoLog Then Return
        Dim sb As New System.Text.StringBuilder(direction)
        For i As Integer = start To Math.Min(start + length, data.Length) - 1
            sb.AppendFormat(" {0:X2}", data(i))
        Next
        Debug.WriteLine(sb.ToString())
    End Sub

    ''' <summary>
    ''' ログイン完了時にリスナーのコールバックへ渡す結果(AsyncStateが接続)
    ''' </summary>
    Private Class LoginResult
        Implements IAsyncResult
        Private m_State As Object
        Public Sub New(ByVal state As Object)
            m_State = state
        End Sub
        Public ReadOnly Property AsyncState As Object Implements IAsyncResult.AsyncState
            Get
                Return m_State
            End Get
        End Property
        Public ReadOnly Property AsyncWaitHandle As Threading.WaitHandle Implements IAsyncResult.AsyncWaitHandle
            Get
                ' No wait handle: the result is complete when created.
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property CompletedSynchronously As Boolean Implements IAsyncResult.CompletedSynchronously
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property IsCompleted As Boolean Implements IAsyncResult.IsCompleted
            Get
                Return True
            End Get
        End Property
    End Class
End Class
