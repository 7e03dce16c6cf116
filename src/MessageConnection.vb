''' <summary>
''' Serves a message-server connection built on EcoConnection, switching off R0020 appending and
''' setting the no-log flag at construction. After authentication it sends five banner lines, each
''' as an 0xBF packet, then the account's 0x28 and 0x29 packets. ProcessData reads a length and an
''' opcode, dumps the packet, and answers known opcodes. It echoes error-log values, creates,
''' deletes or selects characters through the session's account, and replies to login completion
''' with a server endpoint. An inventory-open request gets three packets. Deletion resends the
''' 0x28/0x29 pair, and unknown opcodes get no reply.
''' </summary>
Public Class MessageConnection
    Inherits EcoConnection

    Sub New(s As Net.Sockets.Socket, callback As AsyncCallback)
        MyBase.New(s, callback)
        m_R0020Append = False
        m_NoLog = True
    End Sub

    Protected Overrides Sub CompleteAuth()
        Dim pw = New PacketWriter()
        Dim Strings = New String() {"------------------------------------------------------", _
                                    "エミル・クロニクル・オンライン　Lupinusワールド", _
                                    "SAGA17 ： 太古の封印と無窮の檻", _
                                    "　　　　　～ The Ancient Seal and the Eternal Keep ～", _
                                    "------------------------------------------------------"}
        For ix = 0 To 4
            pw.Init(&HBF)
            pw.Write(0)
            pw.WriteTZSTR(Strings(ix))
            Response(pw)
        Next ix
        MacroR28R29(pw)
    End Sub

    Private Sub MacroR28R29(pw As PacketWriter)

        pw.Init(&H28)
        m_Session.GetAccount().WriteR0028(pw)
        Response(pw)

        pw.Init(&H29)
        m_Session.GetAccount().WriteR0029(pw)
        Response(pw)

    End Sub

    Protected Overrides Sub ProcessData(PlaneSize As Integer, Data() As Byte)
        Dim reader As New PacketReader(Data)
        Dim ln As Short = reader.ReadInt16()
        Dim op As Short = reader.ReadInt16()
        Dim writer As New PacketWriter()

        PacketDumpLog("S", Data, 0, (ln + 2))

        Select Case op
            Case &HA ' Error log
                writer.Init(&HB)
                writer.Write(reader.ReadInt32())
                Response(writer)

            Case &HA0   'TITLE create
                writer.Init(&HA1)
                writer.WD(m_Session.GetAccount().CreateCharacter(reader))
                Response(writer)

            Case &HA5   'TITLE del
                writer.Init(&HA6)
                writer.WB(m_Session.GetAccount().DeleteCharacter(reader))
                Response(writer)
                MacroR28R29(writer)

            Case &HA7   'TITLE select
                m_Session.SelectCharacter(reader.ReadByte())
                writer.Init(&HA8)
                writer.WD(m_Session.GetSelectedCharacter().m_MapID)
                Response(writer)

            Case &H32   'login complete
                reader.Read()
                writer.Init(&H33)
                writer.WriteByte(&HB)
                writer.WriteTSTR("127.0.0.1" + vbNullChar)
                writer.Write(12102)
                Response(writer)

            Case &H2A   '   inventory openlayer
                writer.Init(&H2B)
                Response(writer)

                writer.Init(&HDD)   '  WA_KEEP_OFF(221)
                writer.WriteHex("01 01 00")
                Response(writer)

                writer.Init(&HDE)   'WA_KEEP_END(222)
                Response(writer)

        End Select
    End Sub

    '   情報表示
    Sub UI_VersionInfo()
        Dim Strings = New String() {"バージョン情報", _
                                    My.Application.Info.ProductName, _
                                    String.Format("バージョン {0}", My.Application.Info.Version.ToString())}
        Dim writer As New PacketWriter()
        For ix = 0 To Strings.Length - 1
            writer.Init(&HBF)
            writer.Write(0)
            writer.WriteTZSTR(Strings(ix))
            Response(writer)
        Next ix
    End Sub

End Class
