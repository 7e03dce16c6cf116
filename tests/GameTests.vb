''' <summary>
''' Plays the game protocol against a connected session: each test runs inside WithClient, sends raw
''' packets through Send and checks the order of reply opcodes with Expect or reads reply fields
''' through ReceiveUntil. Server state is checked directly through GetSession, the selected
''' Character and the GameConnection. Some setup goes through GameConnection's UI_ methods or adds
''' items straight to inventories. Item indexes are looked up from the character's items at the
''' moment of each request.
''' </summary>
Public Class GameTests

    ''' <summary>
    ''' build fills the body after the opcode; without it only the opcode is written.
    ''' </summary>
    Private Shared Sub Send(ByVal client As EcoClient, ByVal op As Short, Optional ByVal build As Action(Of PacketWriter) = Nothing)
        Dim pw As New PacketWriter()
        pw.Init(op)
        If build IsNot Nothing Then build(pw)
        client.m_Game.Send(pw)
    End Sub

    Private Shared Function Chara(ByVal client As EcoClient) As Character
        Return GetSession(client.m_Account).GetSelectedCharacter()
    End Function

    Private Shared Function Game(ByVal client As EcoClient) As GameConnection
        Return GetSession(client.m_Account).GetGameConnection()
    End Function

    Private Shared Function IndexOf(ByVal client As EcoClient, ByVal itemID As Integer) As Integer
        ' Last takes the last matching entry in m_Items, so when the character already holds that
        ' ID, the copy listed later is used.
        Return Chara(client).m_Items.Last(Function(i) i.m_ItemID = itemID).m_Index
    End Function

    ''' <summary>Puts items in the bag the way the inventory tool does</summary>
    Private Shared Sub AddToBag(ByVal client As EcoClient, ByVal ParamArray ids() As Integer)
        ' Each ID is added with count 1, and one 0x9D4 reply is awaited per item so that later
        ' Expect calls start after them.
        Game(client).UI_AddItemInventory(ids, ids.Select(Function(i) 1S).ToArray())
        For Each id In ids
            Expect(client, &H9D4)
        Next
    End Sub

    Private Shared Sub Equip(ByVal client As EcoClient, ByVal itemID As Integer)
        ' Request 0x9E7 carries the item's inventory index, then a zero byte.
        Send(client, &H9E7, Sub(pw) pw.WD(IndexOf(client, itemID)).WB(0))
    End Sub

    Private Shared Sub UseItem(ByVal client As EcoClient, ByVal itemID As Integer)
        ' Request 2500 carries the index, a zero Int32 and the bytes 10 and 20.
        Send(client, 2500, Sub(pw) pw.WD(IndexOf(client, itemID)).WD(0).WB(10).WB(20))
    End Sub

    Private Shared Sub SendEvent(ByVal client As EcoClient, ByVal eventID As Integer)
        Send(client, 1510, Sub(pw) pw.WD(eventID).WB(0).WB(0))
    End Sub

    Private Shared Sub Choose(ByVal client As EcoClient, ByVal index As Byte)
        ' Sends the option index for the choice offered after SendEvent.
        Send(client, 1527, Sub(pw) pw.WB(index))
    End Sub

    <Fact>
    Public Sub RefreshPingAndLogout()
        WithClient("game10", Sub(client, main)
                                 ' Each request is answered by the listed opcodes in this order.
                                 Send(client, &H11FE)
                                 Expect(client, &H9E9, &H5E2, &H13EC)
                                 Send(client, 55)
                                 Expect(client, &H9E9, &H157C, &H21C, &H226)
                                 Send(client, 28)
                                 Expect(client, 29)
                                 Send(client, 50)
                                 Expect(client, 51)
                                 ' Opcode 30 ends the connection: ReceiveUntil(-1) waits for an
                                 ' opcode that never comes and yields Nothing once the stream
                                 ' closes, after which the session drops its game connection.
                                 Send(client, 30)
                                 Assert.Null(client.m_Game.ReceiveUntil(-1))
                                 WaitFor(Function() GetSession("game10").GetGameConnection() Is Nothing)
                             End Sub)
    End Sub

    <Fact>
    Public Sub MoveAndThePartnerFollows()
        WithClient("game11", Sub(client, main)
                                 ' Equipping partner 10050100 brings 0x122F, whose first Int32 is
                                 ' the partner's ID.
                                 AddToBag(client, 10050100)
                                 Equip(client, 10050100)
                                 Expect(client, &H9E8, &H217A, &H217B)
                                 Dim partnerID As Integer = client.m_Game.ReceiveUntil(&H122F).ReadInt32()
                                 ' Moving with 1000, -1450, 90 and 0 must leave the character at
                                 ' grid 138,142 facing 2.
                                 Send(client, &H11F8, Sub(pw) pw.WW(1000).WW(-1450).WW(90).WW(0))
                                 Send(client, &H20C, Sub(pw) pw.WD(partnerID))
                                 Expect(client, &H20D, &H217B)
                                 Assert.Equal(New Point(138, 142), Chara(client).m_GridPos)
                                 Assert.Equal(2, Chara(client).m_Dir)
                                 ' The message loop is pumped for 1.5 seconds, since Windows Forms
                                 ' timers only fire while messages are processed, before the
                                 ' partner's 0x11F9 is awaited.
                                 Dim until As Date = Now.AddSeconds(1.5)
                                 While Now < until
                                     Application.DoEvents()
                                     Threading.Thread.Sleep(20)
                                 End While
                                 Dim r = client.m_Game.ReceiveUntil(&H11F9)
                                 Assert.Equal(partnerID, r.ReadInt32())
                             End Sub)
    End Sub

    <Fact>
    Public Sub MotionsAreAnswered()
        WithClient("game12", Sub(client, main)
                                 ' Request 4635 carries a motion and a byte: 622 with 1 comes back
                                 ' in 0x121C after an Int32, and 135 with 0 also brings 0x20.
                                 Send(client, 4635, Sub(pw) pw.WW(622).WB(1))
                                 Dim r = client.m_Game.ReceiveUntil(&H121C)
                                 r.ReadInt32()
                                 Assert.Equal(622, r.ReadInt16())
                                 Send(client, 4635, Sub(pw) pw.WW(135).WB(0))
                                 Expect(client, &H121C, &H20)
                                 ' The two 5050 requests differ: the first gets 0x1397, the second
                                 ' a 0x121C with motion 111.
                                 Send(client, 5050)
                                 Expect(client, &H1397)
                                 Send(client, 5050)
                                 r = client.m_Game.ReceiveUntil(&H121C)
                                 r.ReadInt32()
                                 Assert.Equal(111, r.ReadInt16())
                                 Send(client, 4637, Sub(pw) pw.WW(3))
                                 Expect(client, 4638)
                                 Send(client, 7435, Sub(pw) pw.WB(1).WB(2))
                                 Expect(client, 7436)
                                 Send(client, 4630, Sub(pw) pw.WD(5))
                                 Expect(client, 4631)
                             End Sub)
    End Sub

    <Fact>
    Public Sub EquipTakesConflictingPiecesOffAndUnequip()
        WithClient("game13", Sub(client, main)
                                 Dim c = Chara(client)
                                 AddToBag(client, 50010100, 10050200)
                                 ' Equipping body 50010100 empties slots 6 and 10 after three
                                 ' 0x9E3 replies, and 60156400 ends up at SP_Body.
                                 Equip(client, 50010100)
                                 Expect(client, &H9E3, &H9E3, &H9E3, &H9E8, &H9E9)
                                 Assert.Equal({50010100, 0, 0}, {c.Equip(5), c.Equip(6), c.Equip(10)})
                                 Assert.Equal(Item.StoragePos.SP_Body, c.m_Items.First(Function(i) i.m_ItemID = 60156400).m_StoragePos)

                                 Dim index As Byte = CByte(IndexOf(client, 50010100))
                                 ' Request 0x9E2 takes seven bytes, with the inventory index in
                                 ' the fourth; it empties slot 5.
                                 Send(client, &H9E2, Sub(pw) pw.WB(0).WB(0).WB(0).WB(index).WB(0).WB(0).WB(0))
                                 Expect(client, &H9E3, &H9E8)
                                 Assert.Equal(0, c.Equip(5))

                                 ' Ride partner 10050200 sets m_RidePartnerMotion to 400.
                                 Equip(client, 10050200)
                                 Expect(client, &H9E8, &H9E9)
                                 Assert.Equal(400, c.m_RidePartnerMotion)
                             End Sub)
    End Sub

    <Fact>
    Public Sub UseItemSummonsTheGardenChangesThePartnerOrRefuses()
        WithClient("game14", Sub(client, main)
                                 ' 10022700 calls the garden; 10022701, used while the garden is
                                 ' out, gets a 1001 text after an Int32 and then 5002.
                                 UseItem(client, 10022700)
                                 Expect(client, 2501, 2502, 3000, 5005)
                                 UseItem(client, 10022701)
                                 Dim msg = client.m_Game.ReceiveUntil(1001)
                                 msg.ReadInt32()
                                 Assert.Equal("既に飛空庭を呼び出しています", msg.ReadTSTR())
                                 Expect(client, 5002)

                                 AddToBag(client, 10050300, 10050100)
                                 ' Using 10050300 answers differently once a partner is equipped:
                                 ' 0x203 and 0x122F appear in place of 1015, 1017 and 1018.
                                 UseItem(client, 10050300)
                                 Expect(client, 2501, 2504, 1015, 1017, 1018, 1501)
                                 Equip(client, 10050100)
                                 Expect(client, &H122F)
                                 UseItem(client, 10050300)
                                 Expect(client, 2501, 2504, &H203, &H122F, 1501)

                                 ' 30004300 and 60156400 are refused with -1 as the first Int32 of
                                 ' 2501.
                                 UseItem(client, 30004300)
                                 Assert.Equal(-1, client.m_Game.ReceiveUntil(2501).ReadInt32())
                                 UseItem(client, 60156400)
                                 Assert.Equal(-1, client.m_Game.ReceiveUntil(2501).ReadInt32())
                             End Sub)
    End Sub

    <Fact>
    Public Sub DropPartOfAStackAWholeStackAndTheRefusals()
        WithClient("game15", Sub(client, main)
                                 Dim c = Chara(client)
                                 ' The potion stack starts at 3: dropping 1 leaves a count of 2,
                                 ' and dropping the remaining 2 removes the entry, so
                                 ' GetIndexedItem returns Nothing.
                                 Dim potion As Integer = IndexOf(client, 31100300)
                                 Send(client, 2000, Sub(pw) pw.WD(potion).WW(1))
                                 Expect(client, 1001, &H9CF)
                                 Assert.Equal(2, c.GetIndexedItem(potion).m_Count)
                                 Send(client, 2000, Sub(pw) pw.WD(potion).WW(2))
                                 Expect(client, &H9CE)
                                 Assert.Null(c.GetIndexedItem(potion))

                                 ' Refusals come back in 0x7D1 as a code byte: 0xF5 for 60156400,
                                 ' and 0xFE for ID 99999999, which was added straight to m_Items.
                                 Send(client, 2000, Sub(pw) pw.WD(IndexOf(client, 60156400)).WW(1))
                                 Assert.Equal(CByte(&HF5), client.m_Game.ReceiveUntil(&H7D1).ReadByte())
                                 c.m_Items.AddItem(99999999)
                                 Send(client, 2000, Sub(pw) pw.WD(IndexOf(client, 99999999)).WW(1))
                                 Assert.Equal(CByte(&HFE), client.m_Game.ReceiveUntil(&H7D1).ReadByte())
                             End Sub)
    End Sub

    <Fact>
    Public Sub WarehouseThroughItsEvent()
        WithClient("game16", Sub(client, main)
                                 Dim gc = Game(client)
                                 gc.m_Warehouse1.AddItem(50020100)
                                 gc.m_Warehouse2.AddItem(50030100)
                                 ' Event 11000618 with option 5 opens the warehouse; 2558 with 100
                                 ' resends the three list packets, while 0 gets only 2550.
                                 SendEvent(client, 11000618)
                                 Expect(client, 1500, 1511, 1526)
                                 Choose(client, 5)
                                 Expect(client, 1528, 1519, 2550, 2552, 2553)
                                 Send(client, 2558, Sub(pw) pw.WD(100))
                                 Expect(client, 2550, 2552, 2553)
                                 Send(client, 2558, Sub(pw) pw.WD(0))
                                 Expect(client, 2550)
                                 ' Request 2554 takes an item from the first warehouse into the
                                 ' inventory; it is answered with 0x9D4 and a result of 0 in 2555.
                                 Send(client, 2554, Sub(pw) pw.WD(gc.m_Warehouse1(0).m_Index).WW(1))
                                 Expect(client, &H9D4)
                                 Assert.Equal(0, client.m_Game.ReceiveUntil(2555).ReadInt32())
                                 Assert.Empty(gc.m_Warehouse1)

                                 ' Request 2556 deposits the item again; the 2552 reply carries
                                 ' the new warehouse entry's index after one byte.
                                 Send(client, 2556, Sub(pw) pw.WD(IndexOf(client, 50020100)).WW(1))
                                 Dim r = client.m_Game.ReceiveUntil(2552)
                                 r.ReadByte()
                                 Expect(client, 2510, 2557)
                                 Assert.Equal(50020100, gc.m_Warehouse1(0).m_ItemID)
                                 Assert.Equal(gc.m_Warehouse1(0).m_Index, r.ReadInt32())

                                 Dim c = Chara(client)
                                 ' With 300 warehouse entries a deposit is refused with -5 and the
                                 ' potion stays; with 100 inventory items, taking one out is
                                 ' refused with -5 too.
                                 While gc.m_Warehouse1.Count < 300
                                     gc.m_Warehouse1.AddItem(50020100)
                                 End While
                                 Dim potion As Integer = IndexOf(client, 31100300)
                                 Send(client, 2556, Sub(pw) pw.WD(potion).WW(1))
                                 Assert.Equal(-5, client.m_Game.ReceiveUntil(2557).ReadInt32())
                                 Assert.NotNull(c.GetIndexedItem(potion))
                                 While c.m_Items.Count < 100
                                     c.m_Items.AddItem(50020100)
                                 End While
                                 Send(client, 2554, Sub(pw) pw.WD(gc.m_Warehouse1(0).m_Index).WW(1))
                                 Assert.Equal(-5, client.m_Game.ReceiveUntil(2555).ReadInt32())
                                 ' 2551 closes the warehouse and is answered with 1501.
                                 Send(client, 2551)
                                 Expect(client, 1501)
                             End Sub)
    End Sub

    <Fact>
    Public Sub FlyingGardenMenusBaseUnitsAndFurniture()
        WithClient("game17", Sub(client, main)
                                 Dim c = Chara(client)
                                 Dim s = GetSession("game17")
                                 ' After the garden is called, event 10000313 with option 1 moves
                                 ' the character to the session's garden map, whose ID lies from
                                 ' 70000001 to 74999999.
                                 UseItem(client, 10022700)
                                 Expect(client, 5005)
                                 SendEvent(client, 10000313)
                                 Expect(client, 1500, 1511, 1526)
                                 Choose(client, 1)
                                 Expect(client, 1528, 4006, 7140)
                                 Assert.Equal(s.m_FGMapID, c.m_MapID)
                                 Assert.InRange(s.m_FGMapID, 70000001, 74999999)
                                 Send(client, &H11FE)
                                 Expect(client, 7151, 3200)

                                 AddToBag(client, 30001300, 31070100, 31163201)
                                 ' 7160 sets base unit 0 from the inventory item 30001300.
                                 Send(client, 7160, Sub(pw) pw.WD(IndexOf(client, 30001300)).WD(0))
                                 Expect(client, 7161, 2510, 1001)
                                 Assert.Equal(30001300, theApp.m_GardenManager.m_Garden.BaseUnit(0))

                                 Dim ids As New List(Of Integer)
                                 For Each id In {31070100, 31163201}
                                     ' Each 7170 placement returns the new instance ID as the
                                     ' first Int32 of 7171.
                                     Send(client, 7170, Sub(pw) pw.WD(IndexOf(client, id)).WW(1).WW(2).WW(3).WW(0).WW(0).WW(0))
                                     ids.Add(client.m_Game.ReceiveUntil(7171).ReadInt32())
                                 Next
                                 ' Using 31070100 is answered at once, while 31163201 first offers
                                 ' a choice, and option 2 sets sky 4.
                                 Send(client, 7175, Sub(pw) pw.WD(ids(0)))
                                 Expect(client, 1511, 1500, 7176, 1501)
                                 Send(client, 7175, Sub(pw) pw.WD(ids(1)))
                                 Expect(client, 1500, 1511, 1526)
                                 Choose(client, 2)
                                 Expect(client, 1528, 5053, 1017, 7176, 1501)
                                 Assert.Equal(4, theApp.m_GardenManager.m_Garden.Sky)
                                 ' 7185 moves a piece and 7221 is answered with 7222. 7180 returns
                                 ' the piece to the inventory, so GetFurniture then finds nothing.
                                 Send(client, 7185, Sub(pw) pw.WD(ids(0)).WW(5).WW(5).WW(5).WW(0).WW(0).WW(0))
                                 Expect(client, 7186)
                                 Send(client, 7221, Sub(pw) pw.WD(ids(0)).WD(0))
                                 Expect(client, 7222)
                                 Send(client, 7180, Sub(pw) pw.WD(ids(0)))
                                 Expect(client, 7222, &H9D4, 7181)
                                 Assert.Null(theApp.m_GardenManager.GetFurniture(ids(0)))

                                 ' Event 10000315 moves to the garden map ID plus 5000000; event
                                 ' 12001110 with option 2 lands on map 10023000 at 10,20.
                                 SendEvent(client, 10000315)
                                 Expect(client, 1500, 1511, 4006, 7140)
                                 Assert.Equal(s.m_FGMapID + 5000000, c.m_MapID)
                                 SendEvent(client, 12001110)
                                 Expect(client, 1526)
                                 Choose(client, 2)
                                 Expect(client, 1528, 4636, 1519, &H11FD)
                                 Assert.Equal({10023000, 10, 20}, {c.m_MapID, c.m_GridPos.X, c.m_GridPos.Y})

                                 ' Event 10000313 with option 2 puts the garden away:
                                 ' m_GardenManager becomes Nothing and m_FGID becomes 0.
                                 SendEvent(client, 10000313)
                                 Expect(client, 1526)
                                 Choose(client, 2)
                                 Expect(client, 1528, 3001, 1001, 1501)
                                 Assert.Null(theApp.m_GardenManager)
                                 Assert.Equal(0, s.m_FGID)
                             End Sub)
    End Sub

    <Fact>
    Public Sub LogoutFromTheGardenGoesBackToTheRope()
        WithClient("game18", Sub(client, main)
                                 UseItem(client, 10022700)
                                 SendEvent(client, 10000316)
                                 Expect(client, 5005, 1511, 4006)
                                 ' Logging out while in the garden leaves the character stored at
                                 ' map 10023000, position 10,20.
                                 Send(client, 30)
                                 Assert.Null(client.m_Game.ReceiveUntil(-1))
                                 Dim c = Chara(client)
                                 Assert.Equal({10023000, 10, 20}, {c.m_MapID, c.m_GridPos.X, c.m_GridPos.Y})
                             End Sub)
    End Sub

    <Fact>
    Public Sub MetamorphoseSkillRefusesOrTurnsBack()
        WithClient("game19", Sub(client, main)
                                 Dim c = Chara(client)
                                 ' Skill 2443 targets the character's own instance ID.
                                 Dim skill = Sub(pw As PacketWriter) pw.WW(2443).WD(c.m_InstanceId).WW(0).WB(0).WW(0)
                                 Send(client, 4999, skill)
                                 Dim r = client.m_Game.ReceiveUntil(&H1389)
                                 r.ReadInt16()
                                 ' Without metamorphosis the skill is refused with 0x1F in the
                                 ' byte after the Int16; after UI_Metamorphose the same skill
                                 ' turns the character back.
                                 Assert.Equal(&H1F, r.ReadByte())

                                 Game(client).UI_Metamorphose(10010100)
                                 Expect(client, &H1389, &H20D)
                                 Assert.True(c.m_IsMetamorphose)
                                 Send(client, 4999, skill)
                                 Expect(client, &H1389, &H20D)
                                 Assert.False(c.m_IsMetamorphose)
                             End Sub)
    End Sub
End Class
