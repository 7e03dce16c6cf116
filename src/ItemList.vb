Imports System.Runtime.InteropServices
Imports EcoDresserver.Item

''' <summary>
''' Item list for one storage location. New indices start above m_IxBase. Only the stacking
''' AddItem, CheckAddItem and LoadFile check m_MaxCount; the other AddItem overloads always add.
''' </summary>
Public Class ItemList
    Inherits List(Of Item)

    Public m_Location As Integer
    Public m_Pos As StoragePos
    Public m_IxBase As Integer

    Private m_MaxCount As Integer

    ''' <summary>
    ''' m_MaxCount stays 0 here, so the stacking AddItem adds nothing to a list built this way.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(loc As Integer, pos As StoragePos, IxBase As Integer, MaxCount As Integer)
        m_Location = loc
        m_Pos = pos
        m_IxBase = IxBase
        m_MaxCount = MaxCount
    End Sub

    Function AddItem(ItemID As Integer, Atrib As Integer) As Item
        ' The index is Count + 1 and does not depend on m_IxBase or on the indices already in
        ' the list.
        Return AddItem(Count + 1, ItemID, m_Pos, Atrib)
    End Function

    Function AddItem(Pos As Item.StoragePos, ItemID As Integer, Atrib As Integer) As Item
        Return AddItem(Count + 1, ItemID, Pos, Atrib)
    End Function

    Function AddItem(Index As Integer, ItemID As Integer, Atrib As Integer) As Item
        Return AddItem(Index, ItemID, m_Pos, Atrib)
    End Function

    ''' <summary>
    ''' The inventory slot is left at 0 and the count at 1. ResetInventoryIx can number the
    ''' slots afterwards.
    ''' </summary>
    Function AddItem(Index As Integer, ItemID As Integer, Pos As StoragePos, Atrib As Integer) As Item
        Dim NewItemInfo As New Item With {.m_Index = Index, .m_ItemID = ItemID, .m_Atrib = Atrib, _
                                        .m_InventoryIx = 0, .m_StoragePos = Pos, .m_Count = 1}
        Add(NewItemInfo)
        Return NewItemInfo
    End Function

    Function AddItem(ItemID As Integer) As Item
        ' The index is one past the largest index, and never below m_IxBase + 1. For example,
        ' m_IxBase 100 with indices 101 and 105 gives 106, and an empty list gives 101. The
        ' slot is one past the largest slot at m_Pos.
        Dim NewItemInfo As New Item With {.m_Index = GetMaxIndex() + 1, .m_ItemID = ItemID, .m_Atrib = 1, _
                                        .m_InventoryIx = GetMaxInventoryIx() + 1, .m_StoragePos = m_Pos, .m_Count = 1}
        Add(NewItemInfo)
        Return NewItemInfo
    End Function

    ''' <summary>
    ''' Stores a clone, so the caller's item is never put in the list. The clone's index, slot
    ''' and position are replaced whatever e held.
    ''' </summary>
    Private Function AddItemInternal(e As Item) As Item
        Dim NewItemInfo = CType(e.Clone(), Item)
        NewItemInfo.m_Index = GetMaxIndex() + 1
        NewItemInfo.m_InventoryIx = GetMaxInventoryIx() + 1
        NewItemInfo.m_StoragePos = m_Pos
        Add(NewItemInfo)
        Return NewItemInfo
    End Function


    ' 高速ｱｲﾃﾑ追加
    Sub AddItem(e As Item, ByRef change() As Item, ByRef [add] As Item())
        ' Adds e, filling existing stacks first. On return e.m_Count is what did not fit (0 if
        ' everything was placed). change holds existing entries whose count grew, and add
        ' holds the new entries.
        Dim change_l As List(Of Item) = New List(Of Item)
        Dim add_l As List(Of Item) = New List(Of Item)
        Dim ix As Integer
        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(e.m_ItemID)

        ' A non-stackable item goes in as one entry with its whole count. If the list is full,
        ' nothing is added and e.m_Count is unchanged.
        If Not itemInf.m_Stackable Then
            If Count < m_MaxCount Then
                add_l.Add(AddItemInternal(e))
                e.m_Count = 0
            End If

        Else
            '   まずは既存の分を増やす(最大999個)
            For ix = 0 To Count - 1
                ' A stack holds at most 999. For example, a stack of 990 plus 20 incoming
                ' becomes 999 and leaves 11 in e.
                If Me(ix).m_ItemID = e.m_ItemID AndAlso Me(ix).m_Count < 999 Then
                    Dim add_count As Integer = 999 - Me(ix).m_Count
                    If add_count > e.m_Count Then add_count = e.m_Count
                    If add_count > 0 Then
                        Me(ix).m_Count += CShort(add_count)
                        e.m_Count -= CShort(add_count)
                        change_l.Add(Me(ix))
                    End If
                End If
            Next

            '   既存への追加分、もしくは新規に追加
            While e.m_Count > 0 And Count < m_MaxCount
                ' The clone keeps every other field of e; only the count differs.
                Dim add_e = CType(e.Clone(), Item)
                Dim add_count As Integer = 999
                If add_count > e.m_Count Then add_count = e.m_Count
                add_e.m_Count = CShort(add_count)
                e.m_Count -= CShort(add_count)
                add_l.Add(AddItemInternal(add_e))
            End While
        End If
        change = change_l.ToArray()
        [add] = add_l.ToArray()
    End Sub


    ' 高速ｱｲﾃﾑ追加
    Sub AddItem(itemID As Integer, Count As Short, ByRef change() As Item, ByRef [add] As Item())
        ' SP_Body is replaced with m_Pos when the entry is stored.
        Dim e As Item = New Item With {.m_Index = 0, .m_ItemID = itemID, .m_Atrib = 1, .m_InventoryIx = 0, .m_StoragePos = StoragePos.SP_Body, .m_Count = Count}
        AddItem(e, change, [add])
    End Sub

    '   ｱｲﾃﾑ空き容量を計算する
    Function CheckAddItem(itemID As Integer, Count As Short) As Boolean
        ' Dry run of the stacking AddItem on copies, so this list is never changed. The loop
        ' below has no cap, and the final comparison decides the result.
        Dim [add] As Item = New Item With {.m_ItemID = itemID, .m_Count = Count}
        Dim item_l As ItemList = New ItemList(-1, StoragePos.SP_Container, 0, m_MaxCount)

        ' 一旦コピーしてしまう
        For Each e In Me
            ' Clones are needed because the stack counts are raised below.
            item_l.Add(CType(e.Clone(), Item))
        Next

        ' カタログアイテムの取得
        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(itemID)

        ' スタック不可なら既存のアイテムは弄る必要がない
        If Not itemInf.m_Stackable Then
            ' A non-stackable item always takes exactly one new entry, whatever its count.
            item_l.Add(CType([add].Clone(), Item))
            [add].m_Count = 0
        Else
            '   まずは既存の分を増やす(最大999個)
            For ix As Integer = 0 To item_l.Count - 1
                If item_l(ix).m_ItemID = [add].m_ItemID AndAlso item_l(ix).m_Count < 999 Then
                    Dim add_count As Integer = 999 - item_l(ix).m_Count
                    If add_count > [add].m_Count Then add_count = [add].m_Count
                    If add_count > 0 Then
                        item_l(ix).m_Count += CShort(add_count)
                        [add].m_Count -= CShort(add_count)
                    End If
                End If
            Next

            '   既存への追加分、もしくは新規に追加
            While [add].m_Count > 0
                Dim add_e = CType([add].Clone(), Item)
                Dim add_count As Integer = 999
                If add_count > [add].m_Count Then add_count = [add].m_Count
                add_e.m_Count = CShort(add_count)
                [add].m_Count -= CShort(add_count)
                item_l.Add(add_e)
            End While
        End If

        ' Returns True only if everything fits. A partial fit returns False, even though
        ' AddItem would place part of it.
        Return (item_l.Count <= m_MaxCount)
    End Function

    '   最大インデックスを取得
    Private Function GetMaxIndex() As Integer
        ' Starting from m_IxBase keeps every new index above m_IxBase, even when the list is
        ' empty.
        Dim maxix As Integer = m_IxBase
        Dim ix As Integer
        For ix = 0 To Count - 1
            If Me(ix).m_Index > maxix Then maxix = Me(ix).m_Index
        Next
        Return maxix
    End Function

    '   最大インベントリインデックスを取得
    Private Function GetMaxInventoryIx() As Integer
        ' Only entries at m_Pos are counted; slots at other positions are numbered separately.
        Dim maxix As Integer = 0
        For ix = 0 To Count - 1
            If (Me(ix).m_StoragePos = m_Pos) AndAlso (Me(ix).m_InventoryIx > maxix) Then maxix = Me(ix).m_InventoryIx
        Next
        Return maxix
    End Function

    '   同じインデックスを持つItemInfoを取得する
    Function FindByIndex(Index As Integer) As Item
        ' Returns the first match, or Nothing if none matches.
        For ix = 0 To Count - 1
            If Me(ix).m_Index = Index Then Return Me(ix)
        Next ix
        Return Nothing
    End Function

    '   指定された場所のﾘｽﾄのインベントリインデックスを再計算する
    Public Sub ResetInventoryIx(p As StoragePos)
        ' Numbers the entries at p as 1..n in list order, closing any gaps. Entries at other
        ' positions are left as they are.
        Dim cnt As Integer = 0
        For ix = 0 To Count - 1
            If Me(ix).m_StoragePos = p Then
                cnt += 1
                Me(ix).m_InventoryIx = cnt
            End If
        Next ix
    End Sub

    '   ファイルからアイテムを読み込む
    '   ファイルの書式はADPR⇒Inventoryフォーマットと同じ
    Public Sub LoadFile(Filename As String)
        ' Reads Shift-JIS rows split on comma or tab. A row is used only when its first field
        ' is 8 characters long and parses as an integer; all other rows are skipped. Any
        ' exception shows a message box, and the items read before it stay in the list.
        Dim sr As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Try
            sr = New Microsoft.VisualBasic.FileIO.TextFieldParser(Filename, System.Text.Encoding.GetEncoding("SJIS"))
            sr.TextFieldType = FileIO.FieldType.Delimited
            sr.Delimiters = {",", vbTab}
            While Not sr.EndOfData
                Dim s = sr.ReadFields()
                Dim itemid As Integer
                If s(0).Length = 8 And Count < m_MaxCount AndAlso Int32.TryParse(s(0), itemid) Then  '   IDは8桁表記
                    Dim aIt = AddItem(itemid)
                    Dim itemCount As Integer = 1
                    ' The second field sets the count only for stackable items, capped at 999.
                    ' Otherwise the count stays 1.
                    If s.Length > 1 AndAlso IsNumeric(s(1)) Then
                        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(itemid)
                        If itemInf.m_Stackable Then
                            itemCount = CInt(s(1))
                            If itemCount > 999 Then itemCount = 999
                        End If
                    End If
                    aIt.m_Count = CShort(itemCount)
                End If
            End While

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' Closing in Finally releases the file even when reading throws.
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
        End Try
    End Sub

    '   ファイルに保存する
    '   フォーマットはADPR⇒Inventoryフォーマットと同じ
    Public Function SaveFile(Filename As String, BodyOnly As Boolean) As Boolean
        ' Writes one line per item: ID, tab, count, tab, catalogue name. The file is
        ' overwritten in Shift-JIS. With BodyOnly, only SP_Body entries are written. On
        ' failure it shows the error and returns False.
        Dim sb As New Text.StringBuilder(1024)
        Try
            For Each e In Me
                If Not BodyOnly OrElse (e.m_StoragePos = StoragePos.SP_Body) Then
                    ' Keeps the ID field at least 8 characters, the width LoadFile requires.
                    sb.Append(e.m_ItemID.ToString().PadLeft(8, "0"c))
                    sb.Append(vbTab)    '   欧米の場合はカンマ
                    sb.Append(e.m_Count.ToString())
                    sb.Append(vbTab)    '   欧米の場合はカンマ
                    Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(e.m_ItemID)
                    sb.Append(itemInf.m_Name)
                    sb.AppendLine()
                End If
            Next
            My.Computer.FileSystem.WriteAllText(Filename, sb.ToString(), False, System.Text.Encoding.GetEncoding("SJIS"))
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Cdecl P/Invoke entry points into the native LibEcoDr library. The W functions take UTF-16
''' strings.
''' </summary>
Public Class LibEcoDr
    <DllImport("LibEcoDr", EntryPoint:="GetVersionNumber", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetVersionNumber() As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="InitializeW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function InitializeW(EcoAppPath As String) As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="TestNamedDatFileW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function TestNamedDatFileW(FileIndex As Integer, Filename As String, ByRef FileSize As Integer) As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="SearchAnimW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function SearchAnimW(Filename As String) As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="GetFileCount", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetFileCount() As Integer
    End Function

    <DllImport("LibEcoDr", EntryPoint:="GetReadBuffer", CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Sub GetReadBuffer(recieve() As Byte, size As Integer)
    End Sub

    <DllImport("LibEcoDr", EntryPoint:="GetDatFilenameW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetDatFilenameW(Index As Integer) As String
    End Function

    <DllImport("LibEcoDr", EntryPoint:="GetFileindexW", CharSet:=CharSet.Unicode, CallingConvention:=CallingConvention.Cdecl)>
    Public Shared Function GetFileindexW(Filename As String) As Integer
    End Function

    ''' <summary>
    ''' Values run consecutively from 7 after ARCHIVE_XLS_TABLE = 1. For example,
    ''' ARCHIVE_MAP_TEX is 8 and ARCHIVE_MAPOBJ_ATTR is 11. Inserting or reordering a member
    ''' shifts every later value. FILE_COUNT is one past the last member.
    ''' </summary>
    Enum FileIndex
        ARCHIVE_XLS_TABLE = (1)
        ARCHIVE_MAP_ATTR = 7
        ARCHIVE_MAP_TEX
        ARCHIVE_MAP_MRB
        ARCHIVE_MAP_CT

        ARCHIVE_MAPOBJ_ATTR
        ARCHIVE_MAPOBJ_TEX
        ARCHIVE_MAPOBJ_MRB
        ARCHIVE_MAPOBJ_CT

        ARCHIVE_CHARA_ATTR
        ARCHIVE_CHARA_TEX
        ARCHIVE_CHARA_MRB
        ARCHIVE_CHARA_ANIM
        ARCHIVE_CHARA_CT

        ARCHIVE_EFFECT_ATTR
        ARCHIVE_EFFECT_TEX
        ARCHIVE_EFFECT_MRB
        ARCHIVE_EFFECT_CT

        ARCHIVE_MONSTER_ATTR
        ARCHIVE_MONSTER_TEX
        ARCHIVE_MONSTER_MRB
        ARCHIVE_MONSTER_ANIM

        ARCHIVE_NPC_ATTR
        ARCHIVE_NPC_TEX
        ARCHIVE_NPC_MRB
        ARCHIVE_NPC_ANIM

        ARCHIVE_MARIONETTE_ATTR
        ARCHIVE_MARIONETTE_TEX
        ARCHIVE_MARIONETTE_MRB
        ARCHIVE_MARIONETTE_ANIM

        ARCHIVE_MAP_MAP
        ARCHIVE_MAP_MOD
        ARCHIVE_MAP_OTL
        ARCHIVE_MAP_MOF
        ARCHIVE_MAP_EEF
        ARCHIVE_MAP_ESE

        ARCHIVE_OTHER_ATTR
        ARCHIVE_OTHER_TEX
        ARCHIVE_OTHER_MRB
        ARCHIVE_OTHER_ANIM
        ARCHIVE_OTHER_CT

        ARCHIVE_CHARA2_ATTR
        ARCHIVE_CHARA2_TEX
        ARCHIVE_CHARA2_MRB
        ARCHIVE_CHARA2_ANIM

        ARCHIVE_FURNITURE_ATTR
        ARCHIVE_FURNITURE_TEX
        ARCHIVE_FURNITURE_MRB
        ARCHIVE_FURNITURE_ANIM
        ARCHIVE_FURNITURE_CT

        ARCHIVE_CHARA3_ATTR
        ARCHIVE_CHARA3_TEX
        ARCHIVE_CHARA3_MRB
        ARCHIVE_CHARA3_ANIM

        ARCHIVE_CHARA4_ATTR
        ARCHIVE_CHARA4_TEX
        ARCHIVE_CHARA4_MRB
        ARCHIVE_CHARA4_ANIM

        ARCHIVE_FACE_ATTR
        ARCHIVE_FACE_TEX
        ARCHIVE_FACE_MRB
        ARCHIVE_FACE_ANIM

        ARCHIVE_CHARA5_ATTR
        ARCHIVE_CHARA5_TEX
        ARCHIVE_CHARA5_MRB
        ARCHIVE_CHARA5_ANIM

        ARCHIVE_CHARA6_ATTR
        ARCHIVE_CHARA6_TEX
        ARCHIVE_CHARA6_MRB
        ARCHIVE_CHARA6_ANIM

        ARCHIVE_FACE2_ATTR
        ARCHIVE_FACE2_TEX
        ARCHIVE_FACE2_MRB
        ARCHIVE_FACE2_ANIM

        ARCHIVE_CHARA7_ATTR
        ARCHIVE_CHARA7_TEX
        ARCHIVE_CHARA7_MRB
        ARCHIVE_CHARA7_ANIM

        ARCHIVE_CHARA8_ATTR
        ARCHIVE_CHARA8_TEX
        ARCHIVE_CHARA8_MRB
        ARCHIVE_CHARA8_ANIM

        ARCHIVE_FACE3_ATTR
        ARCHIVE_FACE3_TEX
        ARCHIVE_FACE3_MRB
        ARCHIVE_FACE3_ANIM

        ARCHIVE_CHARA9_ATTR
        ARCHIVE_CHARA9_TEX
        ARCHIVE_CHARA9_MRB
        ARCHIVE_CHARA9_ANIM

        ARCHIVE_MONSTER2_ATTR
        ARCHIVE_MONSTER2_TEX
        ARCHIVE_MONSTER2_MRB
        ARCHIVE_MONSTER2_ANIM

        ARCHIVE_CHARA10_ATTR
        ARCHIVE_CHARA10_TEX
        ARCHIVE_CHARA10_MRB
        ARCHIVE_CHARA10_ANIM


        FILE_COUNT
    End Enum

    Enum ArchiveType
        ID_MASTER = FileIndex.ARCHIVE_XLS_TABLE
        ID_MAP = FileIndex.ARCHIVE_MAP_MAP
        ID_MAP_ARC = FileIndex.ARCHIVE_MAP_EEF
    End Enum

    ''' <summary>
    ''' Returns Nothing when TestNamedDatFileW returns 0. GetReadBuffer copies what that call
    ''' loaded, so it must come second.
    ''' </summary>
    Public Shared Function LoadArchive(Index As Integer, Filename As String) As Byte()
        Dim FileSize As Integer
        Dim Ret As Integer = TestNamedDatFileW(Index, Filename, FileSize)
        If Ret = 0 Then Return Nothing
        ' The upper bound is inclusive, so the array is FileSize + 1 bytes long.
        Dim Buffer(0 To FileSize) As Byte
        GetReadBuffer(Buffer, FileSize)
        Return Buffer
    End Function
End Class
''' <summary>
''' Login endpoint that answers each opcode with a fixed reply. m_IsReady is always True after
''' construction, so 0x30 carries the zero status.
''' </summary>
Public Class LoginConnection
    Inherits EcoConnection

    Public m_IsReady As Boolean

    Sub New(s As Net.Sockets.Socket, callback As AsyncCallback)
        MyBase.New(s, callback)
        m_IsReady = True
        m_NoLog = True
    End Sub

    Protected Overrides Sub CompleteAuth()
        '   何もしない
    End Sub

    ''' <summary>
    ''' Each frame starts with an Int16 length and then an Int16 opcode. ln + 2 includes the
    ''' length field itself. Opcodes not listed here get no reply.
    ''' </summary>
    Protected Overrides Sub ProcessData(PlaneSize As Integer, Data() As Byte)
        Dim reader As New PacketReader(Data)
        Dim ln As Short = reader.ReadInt16()
        Dim op As Short = reader.ReadInt16()
        Dim writer As New PacketWriter()

        PacketDumpLog("S", Data, 0, (ln + 2))

        Select Case op
            Case &HA
                writer.Init(&HB)
                writer.Write(0)
                Response(writer)

            Case &H2F   'ECO2013
                writer.Init(&H30)
                If (Not m_IsReady) Then
                    writer.WriteHex("ff ff ff fe")
                Else
                    writer.WriteHex("00 00 00 00")
                End If

                Response(writer)

            ' Sends 0x32, then one 0x33 per world with a null-terminated name and host:port,
            ' and finally 0x34. The last world points to port 12000 on this machine, where
            ' MessageServerListener listens.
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

    ''' <summary>
    ''' Closes the account and drops the session before the base connection closes.
    ''' </summary>
    Public Overrides Sub CloseConnection()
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
            Dim keyLength As Integer = Math.Min(Math.Max(PubCliKeySize, 0), Math.Max(data.Length - 4, 0))
            PubCliKey = System.Text.Encoding.ASCII.GetString(data, 4, keyLength)
        End Sub

    End Structure
End Namespace
