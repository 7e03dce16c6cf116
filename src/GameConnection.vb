''' <summary>
''' Runs one client's session on the game side: it decodes the login handshake, splits each incoming
''' buffer into typed frames, and answers each frame with one or more reply packets. Every reply
''' uses the same pattern: a PacketWriter is started with Init, filled, then sent with Response.
''' Helpers named Write_r… only fill the writer, so their caller must send it. The session object
''' holds the summoned garden's IDs, rope position and open menu ID, and these link the item-use,
''' event-click and menu-choice handlers across separate requests. SetSession must run before any
''' handler, because every handler reads the cached character. The connection also holds the four
''' warehouse tabs and the optional partner, which equip, movement and map loading all update.
''' </summary>
Public Class GameConnection
    Inherits EcoConnection

    ''' <summary>
    ''' Holds the warehouse tab the client is viewing. It starts at 0 (the first tab) and must equal
    ''' one of the WH_LOC_TAB values for warehouse transfers to take effect.
    ''' </summary>
    Private m_WHTabIndex As Integer

    ''' <summary>
    ''' These tab codes are sent by the client in Proc_s09fe and written back in the warehouse
    ''' header. GetTargetWarehouse maps each code to one of the four lists below.
    ''' </summary>
    Private Const WH_LOC_TAB1 = 0
    Private Const WH_LOC_TAB2 = 100
    Private Const WH_LOC_TAB3 = 110
    Private Const WH_LOC_TAB4 = 111

    ''' <summary>
    ''' Each list is built with its tab code and a storage position, so items added to it are linked
    ''' to that tab.
    ''' </summary>
    Public m_Warehouse1 As New ItemList(WH_LOC_TAB1, Item.StoragePos.SP_Warehouse1, 200000000, 300)
    Public m_Warehouse2 As New ItemList(WH_LOC_TAB2, Item.StoragePos.SP_Warehouse2, 200000000, 300)
    Public m_Warehouse3 As New ItemList(WH_LOC_TAB3, Item.StoragePos.SP_Warehouse1, 200000000, 300)
    Public m_Warehouse4 As New ItemList(WH_LOC_TAB4, Item.StoragePos.SP_Warehouse4, 200000000, 300)

    Private m_Character As Character
    ''' <summary>
    ''' The last pixel-space position and facing reported by a move frame, or set by UI_MoveMap.
    ''' They are kept apart from the character's grid position.
    ''' </summary>
    Public m_Location As Point
    Public m_Dir As Short
    ''' <summary>
    ''' Stays Nothing until a partner item is equipped, and becomes Nothing again when it is
    ''' unequipped. Many handlers send partner packets only when it is set.
    ''' </summary>
    Private m_Partner As Partner
    Private m_Trade As String

    ''' <summary>
    ''' Handles the garden furniture frames (place, use, remove, move, base-unit swap, ride) that
    ''' ProcessData does not match itself. It returns False for unknown types, and ProcessData
    ''' ignores that result, so any other type gets no reply.
    ''' </summary>
    Private Function ProcessData_FG(PacketType As Short, pr As PacketReader, pw As PacketWriter) As Boolean
        Select Case PacketType
            Case 7160 : Proc_s1bf8_FG(pr, pw)
            Case 7170 : Proc_s1c02_FG(pr, pw)
            Case 7175 : Proc_s1c07_FG(pr, pw)
            Case 7180 : Proc_s1c0c_FG(pr, pw)
            Case 7185 : Proc_s1c11_FG(pr, pw)
            Case 7221 : Proc_s1c35_FG(pr, pw)
            Case Else : Return False
        End Select
        Return True
    End Function

    ''' <summary>
    ''' First step of item use. Only the two garden-summoning item IDs are handled here, and they
    ''' are numbered 1 and 2 by subtracting 10022699 (for example 10022701 - 10022699 = 2).
    ''' Returning False lets Proc_s09c4 go on to the partner-item handler.
    ''' </summary>
    Public Function Proc_s09c4_FG(pr As PacketReader, pw As PacketWriter,
                               TargetItem As Item,
                               Index As Integer, Target As Integer, X As Byte, Y As Byte) As Boolean

        Select Case TargetItem.m_ItemID
            Case 10022700, 10022701
                LocateFG(pw, TargetItem.m_ItemID, X, Y, TargetItem.m_ItemID - 10022699)
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Summons the garden at the rope position X,Y on the current map. A nonzero m_FGID on the
    ''' session means a garden is already out. In that case no new IDs are allocated, and the same
    ''' use packets are followed by a message and a cancel packet instead of the rope object.
    ''' </summary>
    Private Sub LocateFG(pw As PacketWriter, ItemID As Integer, X As Byte, Y As Byte, Num As Integer)
        '2501 アイテム使用 2019-02-03
        Dim InUse As Boolean = False
        'そのアイテムは他の人によって召喚されています
        If m_Session.m_FGID Then InUse = True : GoTo L_NOT_FG
        'フレの飛空庭
        m_Session.m_FGID = theApp.GetNextInstanceID(EcoDresserverApp.InstanceIDSpec.FlyGuarden)
        ' These session fields are the only record of where the rope was placed. The menu
        ' handlers, Proc_s11fe and the logout frame later read them back to return the character
        ' there and to redraw the rope.
        m_Session.m_FGItemID = ItemID
        m_Session.m_FGRopeX = X
        m_Session.m_FGRopeY = Y
        m_Session.m_FGRopeMapID = m_Character.m_MapID
        m_Session.m_FGMapID = theApp.GetNextInstanceID(EcoDresserverApp.InstanceIDSpec.FlyGuardenMap)
        ' The house interior gets its own map ID, the garden map ID plus 5000000. Proc_s11fe
        ' compares the character's map with both IDs to decide whether to draw the garden.
        m_Session.m_FGHouseMapID = m_Session.m_FGMapID + 5000000
        m_Session.m_FGSkillObjID = theApp.GetNextInstanceID(EcoDresserverApp.InstanceIDSpec.SkillObj)
        ' The garden is created under the account name, with the 1-or-2 number taken from the
        ' summoning item.
        theApp.GetGardenManager().Create(m_Session.GetAccount().Name, Num)
' Both paths join here. The item-use reply (2501) and its follow-up (2502) are sent whether or not
' a new garden was created.
L_NOT_FG:
        pw.Init(2501)
        pw.WD(ItemID)
        pw.WW(0)
        pw.WD(m_Character.m_InstanceId)
        pw.WD(0).WD(-1)
        pw.WB(X).WB(Y)
        pw.WW(3250).WB(1)
        Response(pw)

        pw.Init(2502)
        pw.WD(ItemID)
        pw.WB(0)
        pw.WD(m_Character.m_InstanceId)
        pw.WB(0)
        pw.WB(X).WB(Y)
        pw.WD(0)
        Response(pw)

        ' InUse is True only when the session already had a garden. In that case the rope object
        ' and its 5005 effect are not sent again.
        If Not InUse Then
            Write_r0bb8(pw)

            pw.Init(5005)
            pw.WW(3250)
            pw.WB(0)
            pw.WD(m_Character.m_InstanceId)
            pw.WB(0)
            pw.WB(X).WB(Y)
            pw.WD(0)
            pw.WB(1)
            Response(pw)

        Else
            ' Sender -1 is used for every system line in this class. The second packet carries the
            ' character's instance ID.
            pw.Init(1001)
            pw.WD(-1)
            pw.WriteTZSTR("既に飛空庭を呼び出しています")
            Response(pw)

            pw.Init(5002)
            pw.WD(m_Character.m_InstanceId)
            pw.WB(0)
            Response(pw)
        End If
    End Sub

    ''' <summary>
    ''' Fills and sends packet 3000, which spawns the rope object. It carries the session's garden
    ''' ID and rope coordinates, and event ID 10000313, which is the ID Proc_s05e6 sends to
    ''' Proc_s05e6_FG when the object is clicked. Proc_s11fe also calls it to redraw the rope after
    ''' a map load.
    ''' </summary>
    Public Sub Write_r0bb8(pw As PacketWriter)
        pw.Init(3000)
        pw.WD(m_Session.m_FGID)
        pw.WriteHex("0B66675F726F70655F303100")
        pw.WB(m_Session.m_FGRopeX).WB(m_Session.m_FGRopeY)
        pw.WB(6)
        pw.WD(10000313)
        pw.WriteTZSTR(m_Character.chara_name & "さんの飛空庭")
        pw.WD(m_Character.chara_id)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Handles a click on a garden-related event. The two menu events store their ID through
    ''' WriteFGMenuHeader, so the later menu choice in Proc_s05f7_FG knows which menu it answers.
    ''' The room and garden events move the character straight away and do not open a menu.
    ''' </summary>
    Public Sub Proc_s05e6_FG(EventID As Integer, X As Byte, Y As Byte, pw As PacketWriter)
        Select Case EventID
            Case 10000313   'フレの飛空庭
                ' The menu body is a fixed byte block after the title. Only the title line depends
                ' on the character.
                WriteFGMenuHeader(EventID, pw)
                pw.Init(1526)
                pw.WriteTZSTR(m_Character.chara_name & "さんの飛空庭 Hit:66")
                pw.WriteHex("06 00")
                pw.WriteHex("01 02 03 04 05 06 18 e9  a3 9b e7 a9 ba e5 ba ad")
                pw.WriteHex("e3 81 b8 e7 a7 bb e5 8b  95 e3 81 99 e3 82 8b 15")
                pw.WriteHex("e3 81 b2 e3 82 82 e3 82  92 e7 89 87 e4 bb 98 e3")
                pw.WriteHex("81 91 e3 82 8b 1b e5 85  a5 e5 ba ad e5 88 b6 e9")
                pw.WriteHex("99 90 e3 82 92 e8 a8 ad  e5 ae 9a e3 81 99 e3 82")
                pw.WriteHex("8b 0f e7 9c 8b e6 9d bf  e3 82 92 e5 87 ba e3 81")
                pw.WriteHex("99 18 e9 a3 9b e7 a9 ba  e5 ba ad e5 80 89 e5 ba")
                pw.WriteHex("ab e3 82 92 e9 96 8b e3  81 8f 0f e4 bd 95 e3 82")
                pw.WriteHex("82 e3 81 97 e3 81 aa e3  81 84 01 00 00 00 00 00")
                pw.WriteHex("00")
                Response(pw)
            ' Entering the house puts the character on the house map at grid (5,11) facing 4.
            ' ShowFG1 then sends the new position and the garden's base units.
            Case 10000315 'Room
                Write_r05dc(pw) '05DC 没入時にセットされる
                Response(pw)
                pw.Init(1511)
                pw.WD(EventID).WD(0)
                Response(pw)
                m_Character.m_MapID = m_Session.m_FGHouseMapID
                m_Character.m_GridPos.X = 5
                m_Character.m_GridPos.Y = 11
                m_Character.m_Dir = 4
                ShowFG1(pw)
            ' Entering the garden uses the garden map at grid (6,8) facing 0. It reuses the same
            ' open (1500), event (1511) and ShowFG1 sequence as the house.
            Case 10000316 'Garden
                Write_r05dc(pw) '05DC 没入時にセットされる
                Response(pw)
                pw.Init(1511)
                pw.WD(EventID).WD(0)
                Response(pw)
                m_Character.m_MapID = m_Session.m_FGMapID
                m_Character.m_GridPos.X = 6
                m_Character.m_GridPos.Y = 8
                m_Character.m_Dir = 0
                ShowFG1(pw)
            ' A second garden menu with a fixed item list. Its choices are handled under MenuID
            ' 12001110 in Proc_s05f7_FG.
            Case 12001110
                WriteFGMenuHeader(EventID, pw)
                pw.Init(1526)
                pw.WriteTZSTR("何をする？")
                pw.WriteHex("09 00 01  02 03 04 05 06 07 08 09")
                pw.WriteHex("18 e9 a3 9b e7 a9 ba e5  ba ad e3 82 92 e6 94 b9")
                pw.WriteHex("e9 80 a0 e3 81 99 e3 82  8b 18 e9 a3 9b e7 a9 ba")
                pw.WriteHex("e5 ba ad e3 81 8b e3 82  89 e3 81 8a e3 82 8a e3")
                pw.WriteHex("82 8b 1b e5 85 a5 e5 ba  ad e5 88 b6 e9 99 90 e3")
                pw.WriteHex("82 92 e8 a8 ad e5 ae 9a  e3 81 99 e3 82 8b 0f e7")
                pw.WriteHex("9c 8b e6 9d bf e3 82 92  e5 87 ba e3 81 99 18 e9")
                pw.WriteHex("a3 9b e7 a9 ba e5 9f 8e  e3 81 ab e7 a7 bb e5 8b")
                pw.WriteHex("95 e3 81 99 e3 82 8b 18  e5 ae b6 e5 85 b7 e3 83")
                pw.WriteHex("aa e3 82 b9 e3 83 88 e3  82 92 e9 96 8b e3 81 8f")
                pw.WriteHex("1e e3 83 9e e3 83 8d e3  82 ad e3 83 b3 e3 83 aa")
                pw.WriteHex("e3 82 b9 e3 83 88 e3 82  92 e9 96 8b e3 81 8f 18")
                pw.WriteHex("e9 a3 9b e7 a9 ba e5 ba  ad e5 80 89 e5 ba ab e3")
                pw.WriteHex("82 92 e9 96 8b e3 81 8f  12 e3 81 aa e3 81 ab e3")
                pw.WriteHex("82 82 e3 81 97 e3 81 aa  e3 81 84 01 00 00 00 00")
                pw.WriteHex("00 00")
                Response(pw)
            Case 12001112
        End Select

        Return

    End Sub

    ''' <summary>
    ''' Opens an event conversation: 1500 then 1511 with the event ID. It records the ID as the
    ''' pending menu, and that ID is also used for furniture menus whose ID comes from the garden
    ''' manager.
    ''' </summary>
    Private Sub WriteFGMenuHeader(EventID As Integer, pw As PacketWriter)
        Write_r05dc(pw) '05DC 没入時にセットされる
        Response(pw)
        pw.Init(1511)
        pw.WD(EventID).WD(0)
        Response(pw)
        m_Session.m_MenuID = EventID
    End Sub

    ''' <summary>
    ''' Sends packet 1528 with a zero byte. Every closing path below sends it before the 1501 close,
    ''' except choices 7, 8 and Else of the second menu.
    ''' </summary>
    Public Sub Write_r05f8(pw As PacketWriter)
        pw.Init(1528)
        pw.WB(0)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Answers a menu choice by looking at the menu ID stored when the menu was opened. It returns
    ''' True when m_MenuID ends up 0. With no menu open, m_MenuID is already 0, so the result is
    ''' True and the warehouse handler is skipped, unless the fallback branch leaves a nonzero ID in
    ''' place.
    ''' </summary>
    Public Function Proc_s05f7_FG(MenuIndex As Byte, pw As PacketWriter) As Boolean
        Dim MenuID As Integer = m_Session.m_MenuID
        Dim InstanceID As Integer = 0
        Dim Motion1 As Short = 0
        Dim Motion2 As Short = 0
        Select Case MenuID

            ' Choices for the rope object's menu. Whatever is chosen, the pending menu is cleared
            ' afterwards.
            Case 10000313  'フレの飛空庭
                Select Case MenuIndex
                    ' Going down the ladder lands at grid (6,11) facing 4 on the garden map. This
                    ' differs from the (6,8) used by the direct garden event.
                    Case 1 'はしごを降りる
                        Write_r05f8(pw)
                        m_Character.m_MapID = m_Session.m_FGMapID
                        m_Character.m_GridPos.X = 6
                        m_Character.m_GridPos.Y = 11
                        m_Character.m_Dir = 4
                        ShowFG1(pw)
                    Case 2 '飛空庭のひもを消す
                        Write_r05f8(pw)
                        ' Dismissing the rope clears the garden manager reference and sends
                        ' removal 3001 with the garden ID. A system message and a three-packet NPC
                        ' talk block follow, and ClearGarden resets the session's garden state
                        ' last, after everything that reads m_FGID has been sent.
                        theApp.m_GardenManager = Nothing
                        pw.Init(3001)
                        pw.WD(m_Session.m_FGID)
                        Response(pw)
                        pw.Init(1001)
                        pw.WD(-1)
                        pw.WriteTZSTR("飛空庭のひもが消滅しました")
                        Response(pw)
                        pw.Init(1015)
                        Response(pw)
                        pw.Init(1017)
                        pw.WD(0).WW(0)
                        pw.WriteHex("0118E381B2E38282E38292E78987E4BB98E38191E3819FEFBC8100000100000000000000")
                        Response(pw)
                        pw.Init(1018)
                        Response(pw)
                        Write_r05dd(pw)
                        Response(pw)
                        ' This must come after 3001, because that packet is built from
                        ' m_Session.m_FGID.
                        m_Session.ClearGarden()
                    Case 3
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case 4
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case 5
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case Else
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                End Select
                m_Session.m_MenuID = 0
            Case 12001110
                Select Case MenuIndex

                    ' Choice 1 sends packet 1542 with fixed values and then closes the
                    ' conversation.
                    Case 1
                        Write_r05f8(pw)
                        pw.Init(1542)
                        pw.WD(1).WD(21)
                        pw.WD(-1).WD(-1).WB(0)
                        Response(pw)
                        Write_r05dd(pw)
                        Response(pw)

                    ' Leaving the garden plays an effect, then waits 330 and 1650 through 1515
                    ' packets, with a fixed 1519 packet in between. It then restores the rope map
                    ' and coordinates saved by LocateFG and redraws the map. The partner is
                    ' repositioned inside Macro_WriteMap.
                    Case 2
                        Write_r05f8(pw)
                        pw.Init(4636)
                        pw.WD(12001111).WW(612)
                        pw.WB(0).WB(0)
                        pw.WD(1)
                        Response(pw)
                        Macro_WrtiteWait(330, pw)
                        pw.Init(1519)
                        pw.WriteHex("00 00 08 b7  00 00 00 00 00 64 32")
                        Response(pw)
                        Macro_WrtiteWait(1650, pw)
                        m_Character.m_MapID = m_Session.m_FGRopeMapID
                        m_Character.m_GridPos.X = m_Session.m_FGRopeX
                        m_Character.m_GridPos.Y = m_Session.m_FGRopeY
                        Macro_WriteMap(pw)

                    Case 3
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case 4
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case 5
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)
                    Case 6
                        Write_r05f8(pw)
                        Write_r05dd(pw)
                        Response(pw)

                    ' These choices send only the close packet, without the 1528 that the others
                    ' send first.
                    Case 7
                        Write_r05dd(pw)
                        Response(pw)
                    Case 8
                        Write_r05dd(pw)
                        Response(pw)

                    Case Else
                        Write_r05dd(pw)
                        Response(pw)
                End Select
                m_Session.m_MenuID = 0
            ' Both choices of this menu do nothing. The pending ID is still cleared so the next
            ' choice is not read as part of it.
            Case 31300000
                Select Case MenuIndex
                    Case 1
                    Case 2
                End Select
                m_Session.m_MenuID = 0
            ' Any other menu ID is treated as a furniture menu opened through Proc_s1c07_FG.
            ' GetSkyID turns the menu ID into a sky value. A negative result means the ID is not a
            ' sky menu, and then nothing is sent and m_MenuID is left as it was.
            Case Else

                Dim SkyID As Integer = theApp.GetGardenManager.GetSkyID(m_Session.m_MenuID)
                If SkyID >= 0 Then
                    Write_r05f8(pw)
                    Dim msg As String
                    ' Choice 1 resets the sky to 0. Any other choice applies the sky value mapped
                    ' from this menu. For example, a menu that maps to sky 4 and a choice of 2
                    ' sets Sky = 4.
                    If MenuIndex = 1 Then
                        theApp.GetGardenManager.m_Garden.Sky = 0
                        msg = "デフォルトに変更しました"
                    Else
                        theApp.GetGardenManager.m_Garden.Sky = SkyID
                        msg = "変更しました"
                    End If
                    Write_r13bd(pw)
                    Response(pw)
                    Macro_SimpleNPCTalk(pw, msg)

                    ' The Boolean tells the garden manager whether the default was chosen. It
                    ' fills in the furniture instance and two motion values, which are then sent
                    ' in 7176.
                    theApp.GetGardenManager.GetMenuData((MenuIndex = 1), InstanceID, Motion1, Motion2)

                    pw.Init(7176)
                    pw.WD(InstanceID).WW(Motion1).WW(Motion2).WD(0)
                    Response(pw)

                    Write_r05dd(pw)
                    Response(pw)
                    m_Session.m_MenuID = 0
                End If

        End Select
        ' Returning False sends the choice on to Proc_s05f7_WH. This happens only when an
        ' unrecognised nonzero menu ID is still pending.
        If m_Session.m_MenuID = 0 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Sends packet 1515 carrying t, used between steps of a scripted sequence. The two callers
    ''' pass 330 and 1650.
    ''' </summary>
    Private Sub Macro_WrtiteWait(t As Integer, pw As PacketWriter)
        pw.Init(1515)
        pw.WD(t)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Redraws the character after it enters the garden or house. Callers must set the map, grid
    ''' position and facing first, because packet 7140 reads them together with the garden's
    ''' base-unit array.
    ''' </summary>
    Private Sub ShowFG1(pw As PacketWriter)
        pw.Init(4006)
        pw.WD(m_Character.m_InstanceId).WB(0)  'targetable?
        Response(pw)

        ' The base units are written as an array, followed by a count byte of 9 and nine zero
        ' bytes.
        pw.Init(7140)
        pw.WD(m_Character.m_MapID)
        pw.WB(m_Character.m_GridPos.X)
        pw.WB(m_Character.m_GridPos.Y)
        pw.WB(m_Character.m_Dir)
        pw.WAD(theApp.m_GardenManager.m_Garden.BaseUnit) 'Base
        pw.WB(9).WriteHex("000000000000000000")
        pw.WB(1)
        Response(pw)

        pw.Init(4650)
        pw.WriteByte(0)
        Response(pw)

        Macro_WritePlayerState0(pw)
        Macro_WritePlayerState1(pw)
        m_Character.Write_r0223(pw)
        Response(pw)

        m_Character.Write_r0230(pw)
        Response(pw)

    End Sub

    ''' <summary>
    ''' Finishes loading the garden or house map. It is reached from Proc_s11fe when the character's
    ''' map matches either garden map ID. MapIsFGRoom chooses which furniture set is sent, and
    ''' weather and sky are sent only outside the house.
    ''' </summary>
    Private Sub ShowFG2(pw As PacketWriter)
        Dim Garden = theApp.GetGardenManager
        pw.Init(4650)
        pw.WriteByte(0)
        Response(pw)

        ' Movement speed 250 is set and sent while inside the garden.
        m_Character.m_MoveSpeed = 250
        m_Character.Write_r1239(pw)
        Response(pw)

        pw.Init(7151)
        pw.WD(m_Character.m_MapID)   'field
        theApp.m_GardenManager.Write_Furniture(pw, m_Session.MapIsFGRoom)
        Response(pw)


        If Not m_Session.MapIsFGRoom Then
            Write_r13bc(pw)
            Response(pw)

            Write_r13bd(pw)
            Response(pw)

        End If

        m_Character.Write_r09e9(pw) 'EqChange

        Response(pw)

        Macro_WriteSkill(pw)

        ' Only in the outdoor garden, and only once a house stands, does the door event area get
        ' added. It uses the same event ID 10000315 and cell (6,7) that Proc_s1bf8_FG adds when
        ' base unit 3 is filled.
        If Not m_Session.MapIsFGRoom AndAlso Garden.HasHouse Then
            'フレの部屋
            Write_r0c80(pw, 10000315, 6, 7, 6, 7, 0)
        End If

    End Sub
    ''' <summary>
    ''' Both helpers only fill the writer, so the caller must call Response. The values come from
    ''' the current garden's weather and sky.
    ''' </summary>
    Private Sub Write_r13bc(pw As PacketWriter)
        pw.Init(5052) 'State50
        pw.WB(theApp.GetGardenManager.m_Garden.Weather)
    End Sub
    Private Sub Write_r13bd(pw As PacketWriter)
        pw.Init(5053)
        pw.WB(theApp.GetGardenManager.m_Garden.Sky)
    End Sub

    ''' <summary>
    ''' Places one unit of an inventory stack as furniture. The request holds the bag index and six
    ''' 16-bit location and rotation values. A clone with count 1 goes to the garden, and the stack
    ''' shrinks by one: a stack of 3 becomes 2 and is refreshed with 09CF, while a stack of 1 is
    ''' removed with 2510.
    ''' </summary>
    Private Sub Proc_s1c02_FG(pr As PacketReader, pw As PacketWriter)
        Dim LocRot(5) As Short
        Dim FC As Integer = pr.ReadInt32
        LocRot(0) = pr.ReadInt16
        LocRot(1) = pr.ReadInt16
        LocRot(2) = pr.ReadInt16
        LocRot(3) = pr.ReadInt16
        LocRot(4) = pr.ReadInt16
        LocRot(5) = pr.ReadInt16
        Dim Origin = m_Character.m_Items.FindByIndex(FC)
        Dim OriginEle = theApp.m_ItemManager.GetElement(Origin.m_ItemID)
        ' Cloning keeps the bag entry separate from the placed furniture, so lowering Origin's
        ' count does not change the placed item.
        Dim target = CType(Origin.Clone, Item)
        target.m_Count = 1
        Dim Ref = theApp.m_GardenManager.PutFurniture(m_Session.MapIsFGRoom, target, LocRot)

        Origin.m_Count -= 1
        If Origin.m_Count = 0 Then
            Write_r09ce(pw, FC)

            m_Character.m_Items.Remove(Origin)
        Else
            Origin.Write_r09CF(pw)
            Response(pw)
        End If

        ' The placement reply echoes the six LocRot values in order. The garden manager supplies
        ' the instance ID and motion ID.
        pw.Init(7171)
        pw.WD(Ref.InstanceID)
        pw.WD(Ref.FurnitureItem.m_ItemID)
        pw.WD(Ref.FurnitureItem.m_Looks)
        pw.WB(0)
        For i = 0 To 5
            pw.WW(LocRot(i))
        Next
        pw.WW(Ref.MotionID)
        pw.WriteTZSTR(OriginEle.m_Name)
        Response(pw)

        Write_r03e9(pw, -1, OriginEle.m_Name & "を配置しました")

    End Sub

    ''' <summary>
    ''' Puts a placed furniture item back in the bag. At 100 or more bag entries it returns without
    ''' any reply. AddItem reports merged and new entries through the two arrays, and each is sent
    ''' to the client before the 7181 removal.
    ''' </summary>
    Private Sub Proc_s1c0c_FG(pr As PacketReader, pw As PacketWriter)
        Dim Garden = theApp.GetGardenManager
        Dim FC As Integer = pr.ReadInt32

        'container size ok/ng
        If m_Character.m_Items.Count >= 100 Then Return

        Dim target = Garden.RemoveFurniture(m_Session.MapIsFGRoom, FC)

        Dim UpGrade() As Item = Nothing
        Dim StackList() As Item = Nothing
        m_Character.m_Items.AddItem(target, UpGrade, StackList)

        ' While riding furniture, the ride is ended first by sending 7222 with SelIX -1 for that
        ' instance.
        If Garden.m_InRide Then
            Write_r1c36(pw, FC, -1)
        End If

        For Each it In UpGrade
            it.Write_r09CF(pw)
            Response(pw)
        Next

        For Each it In StackList
            it.Write_r09D4(pw)
            Response(pw)
        Next

        pw.Init(7181)
        pw.WD(FC)
        Response(pw)


        Dim Target_e = theApp.m_ItemManager.GetElement(target.m_ItemID)
        Write_r03e9(pw, -1, Target_e.m_Name & "を撤去しました")


    End Sub

    ''' <summary>
    ''' Moves placed furniture and echoes the new six values in packet 7186. The garden manager is
    ''' updated before the reply.
    ''' </summary>
    Private Sub Proc_s1c11_FG(pr As PacketReader, pw As PacketWriter)
        Dim LocRot(5) As Short
        Dim FC As Integer = pr.ReadInt32
        LocRot(0) = pr.ReadInt16
        LocRot(1) = pr.ReadInt16
        LocRot(2) = pr.ReadInt16
        LocRot(3) = pr.ReadInt16
        LocRot(4) = pr.ReadInt16
        LocRot(5) = pr.ReadInt16


        theApp.m_GardenManager.MoveFurniture(m_Session.MapIsFGRoom, FC, LocRot)
        pw.Init(7186)
        pw.WD(FC)
        pw.WW(LocRot(0))
        pw.WW(LocRot(1))
        pw.WW(LocRot(2))
        pw.WW(LocRot(3))
        pw.WW(LocRot(4))
        pw.WW(LocRot(5))
        Response(pw)
    End Sub

    ''' <summary>
    ''' The ride flag is on for any SelIX of 0 or more and off for negative values. Proc_s1c0c_FG
    ''' reads it when furniture is removed.
    ''' </summary>
    Private Sub Proc_s1c35_FG(pr As PacketReader, pw As PacketWriter)
        Dim SkillID As Integer = pr.ReadInt32
        Dim SelIX As Integer = pr.ReadInt32
        theApp.GetGardenManager.m_InRide = (SelIX >= 0)
        Write_r1c36(pw, SkillID, SelIX)
    End Sub

    Private Sub Write_r1c36(pw As PacketWriter, InstanceID As Integer, SelIX As Integer)
        pw.Init(7222)
        pw.WD(0)
        pw.WD(InstanceID)
        pw.WD(SelIX)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Swaps the item in one base-unit slot of the garden. An index outside the array ends the
    ''' request. An occupied slot is emptied into the bag first, then the item at bag index FC, if
    ''' there is one, is placed. Both steps can run in one request, which swaps the two items.
    ''' </summary>
    Private Sub Proc_s1bf8_FG(pr As PacketReader, pw As PacketWriter)
        Dim Garden = theApp.GetGardenManager
        Dim FC As Integer = pr.ReadInt32
        Dim BaseIX As Integer = pr.ReadInt32
        If BaseIX < 0 OrElse BaseIX >= Garden.m_Garden.BaseUnit.Count Then Return
        Dim BaseItemID As Integer = Garden.m_Garden.BaseUnit(BaseIX)
        ' A nonzero item ID means the slot is occupied. A value of 0 marks it empty, as the next
        ' line sets.
        If BaseItemID Then
            Garden.m_Garden.BaseUnit(BaseIX) = 0
            Dim target = m_Character.m_Items.AddItem(BaseItemID)
            Dim target_e = theApp.m_ItemManager.GetElement(BaseItemID)
            target.Write_r09D4(pw)
            Response(pw)
            ' Slot 3 holds the house. Emptying it removes the door event area at (6,7), and
            ' filling it adds that area back, as ShowFG2 does.
            If BaseIX = 3 Then
                '部屋を消す
                Write_r0c81(pw, 6, 7, 6, 7)
            End If

            pw.Init(7161)
            pw.WD(0).WD(BaseIX).WB(0)
            Response(pw)

            Write_r03e9(pw, -1, target_e.m_Name & "を撤去しました")

        End If

        ' When FC matches no bag item, the request only empties the slot.
        Dim UsedItem = m_Character.m_Items.FindByIndex(FC)
        If UsedItem IsNot Nothing Then
            Garden.m_Garden.BaseUnit(BaseIX) = UsedItem.m_ItemID
            Dim UsedItem_e = theApp.m_ItemManager.GetElement(UsedItem.m_ItemID)
            m_Character.m_Items.Remove(UsedItem)
            If BaseIX = 3 Then
                '部屋を建てる
                Write_r0c80(pw, 10000315, 6, 7, 6, 7, 0)
            End If

            pw.Init(7161)
            pw.WD(UsedItem.m_ItemID)
            pw.WD(BaseIX).WB(0)
            Response(pw)
            Write_r09ce(pw, FC)
            Write_r03e9(pw, -1, UsedItem_e.m_Name & "を配置しました")

        End If

    End Sub

    ''' <summary>
    ''' Uses placed furniture. The garden manager returns the kind of reaction, the motions, and a
    ''' menu ID. For both menu kinds that menu ID is stored as m_MenuID, so the player's answer
    ''' reaches the fallback branch of Proc_s05f7_FG.
    ''' </summary>
    Private Sub Proc_s1c07_FG(pr As PacketReader, pw As PacketWriter)
        Dim FC As Integer = pr.ReadInt32
        Dim Motion1 As Short = 0
        Dim Motion2 As Short = 0
        Dim MenuIndex As Integer = 0

        Select Case theApp.m_GardenManager.UseFurniture(FC, Motion1, Motion2, MenuIndex)
            Case SubSystem.GardenManager.UseResult.Motion
                Macro_FurnitureAnim(pw, FC, Motion1, Motion2)
            Case SubSystem.GardenManager.UseResult.PartnerMenu
                WriteFGMenuHeader(MenuIndex, pw)
                pw.Init(1526)
                ' Each two-choice menu writes the option count and the option indices 0 and 1,
                ' then the count again before the labels. A terminated empty string and zeros
                ' close the body.
                pw.WriteTZSTR("どんな話をする？")
                pw.WB(2)
                pw.WB(0).WB(1)
                pw.WB(2)
                pw.WriteTSTR("そのまま話す")
                pw.WriteTSTR("ポーズをとってもらう")
                pw.WriteTZSTR("")
                pw.WB(0)
                pw.WD(0)
                Response(pw)
            Case SubSystem.GardenManager.UseResult.SkyMenu
                WriteFGMenuHeader(MenuIndex, pw)
                pw.Init(1526)
                pw.WriteTZSTR("飛空庭の空を変更しますか？")
                pw.WB(2)
                pw.WB(0).WB(1)
                pw.WB(2)
                pw.WriteTSTR("デフォルトにする")
                pw.WriteTSTR("変更する")
                pw.WriteTZSTR("")
                pw.WB(0)
                pw.WD(0)
                Response(pw)

            Case Else


        End Select


    End Sub

    ''' <summary>
    ''' Plays a furniture motion inside its own event: 1511 with the instance, 1500 open, 7176
    ''' motion, then 1501 close.
    ''' </summary>
    Private Sub Macro_FurnitureAnim(pw As PacketWriter, InstanceID As Integer, Motion1 As Short, Motion2 As Short)
        pw.Init(1511)
        pw.WD(InstanceID).WD(0)
        Response(pw)

        Write_r05dc(pw)
        Response(pw)

        pw.Init(7176)
        pw.WD(InstanceID)
        pw.WW(Motion1).WW(Motion2).WD(0)
        Response(pw)

        Write_r05dd(pw)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Wraps one line in an array so that both overloads produce the same packets.
    ''' </summary>
    Private Sub Macro_SimpleNPCTalk(pw As PacketWriter, Talk As String)
        Macro_SimpleNPCTalk(pw, {Talk})
    End Sub

    ''' <summary>
    ''' Shows an NPC dialogue: 1015 starts it, 1017 carries the line count and each line, and 1018
    ''' ends it. For example, Macro_UnchangePartner passes two lines, so the count byte is 2.
    ''' </summary>
    Private Sub Macro_SimpleNPCTalk(pw As PacketWriter, Talk() As String)

        pw.Init(1015)
        Response(pw)

        pw.Init(1017)
        pw.WD(0).WW(0)
        pw.WB(Talk.Length)
        For i = 0 To Talk.Length - 1
            pw.WriteTSTR(Talk(i))
        Next
        pw.WriteHex("00000100000000000000")
        Response(pw)

        pw.Init(1018)
        Response(pw)

    End Sub



    ''' <summary>
    ''' Adds an event area from (sx,sy) to (ex,ey) with an effect ID. Write_r0c81 removes the area
    ''' with the same corners.
    ''' </summary>
    Public Sub Write_r0c80(pw As PacketWriter, EventID As Integer, sx As Integer, sy As Integer, ex As Integer, ey As Integer, EffectID As Integer)
        pw.Init(3200)
        pw.WD(EventID).WD(sx).WD(sy).WD(ex).WD(ey)
        pw.WD(EffectID).WB(0) '0
        Response(pw)
    End Sub

    Public Sub Write_r0c81(pw As PacketWriter, sx As Integer, sy As Integer, ex As Integer, ey As Integer)
        pw.Init(3201)
        pw.WD(sx).WD(sy).WD(ex).WD(ey)
        Response(pw)
    End Sub
    ''' <summary>
    ''' Packet 2510 removes the inventory entry at this index on the client. It is sent whenever a
    ''' whole stack leaves the bag.
    ''' </summary>
    Public Sub Write_r09ce(pw As PacketWriter, index As Integer)
        pw.Init(2510)
        pw.WD(index)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Sends a chat or system line. Every caller in this class passes -1 as the sender.
    ''' </summary>
    Public Sub Write_r03e9(pw As PacketWriter, Sender As Integer, Message As String)
        pw.Init(1001)
        pw.WD(Sender)
        pw.WriteTZSTR(Message)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Sends packet 1010 with a single 16-bit message number.
    ''' </summary>
    Public Sub Write_r03f2(pw As PacketWriter, Msg As Short)
        pw.Init(1010)
        pw.WW(Msg)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Fills packet 4655 with the partner's instance, the owner's IDs and level, the partner's grid
    ''' position and facing, and two fixed 64-bit values. It has no Response, so the caller sends
    ''' it. It needs m_Partner to be set.
    ''' </summary>
    Public Sub Write_r122f(pw As PacketWriter)
        pw.Init(4655) '4655 = 122f
        pw.Write(m_Partner.m_InstanceId)
        pw.WriteHex("03")
        pw.WD(m_Character.m_InstanceId)
        pw.WD(m_Character.chara_id)
        pw.WB(m_Character.lv_base)
        pw.WriteHex("00 00 00 00 00")
        m_Partner.WriteGridPos(pw)
        pw.WriteHex("03 f4")
        pw.WB(m_Partner.m_Dir)

        pw.WriteLong(7255)
        pw.WriteLong(7255)
    End Sub

    ''' <summary>
    ''' Spawns the current partner for the client. The order is: appearance (4655), the partner's
    ''' own status packets, the player's stand state, then the partner's remaining packets, and
    ''' finally the player's 0230.
    ''' </summary>
    Private Sub Macro_WritePartner(pw As PacketWriter)
        Write_r122f(pw)
        Response(pw)
        m_Partner.Write_r157C(pw)
        Response(pw)
        m_Partner.Write_r0fa6(pw)
        Response(pw)
        m_Partner.Write_r217a(pw)
        Response(pw)
        pw.Init(8571)
        m_Partner.Write_r217b(pw)
        Response(pw)
        'Stand
        Macro_WritePlayerState1(pw)
        m_Partner.Write_r218e(pw)
        Response(pw)
        m_Partner.Write_r0221(pw)
        Response(pw)
        m_Partner.Write_r021c(pw)
        Response(pw)
        m_Character.Write_r0230(pw)

        Response(pw)
    End Sub

    ''' <summary>
    ''' Shared start of a partner-changing item use: the use reply (2501), 2504, then 1500 opening
    ''' an event that the caller must close with 1501.
    ''' </summary>
    Private Sub ChangePartnerCommon(pw As PacketWriter, ItemID As Integer, Target As Integer, X As Byte, Y As Byte)
        pw.Init(2501)
        pw.WD(ItemID).WW(0)
        pw.WD(Target).WD(0)
        pw.WD(Target)
        pw.WB(X).WB(Y)
        pw.WB(0).WB(0)
        Response(pw)
        pw.Init(2504)
        pw.WD(ItemID)
        pw.WB(0)
        pw.WD(Target)
        pw.WD(0)
        Response(pw)
        Write_r05dc(pw)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Sends the partner item's updated entry and respawn packets, so the client picks up the
    ''' changed looks, then closes the event.
    ''' </summary>
    Private Sub Macro_ChangePartner(pw As PacketWriter, ItemID As Integer, PartnerItem As Item, Target As Integer, X As Byte, Y As Byte)
        ChangePartnerCommon(pw, ItemID, Target, X, Y)
        PartnerItem.Write_r0203(pw)
        Response(pw)
        Write_r122f(pw)
        Response(pw)
        m_Partner.Write_r157C(pw)
        Response(pw)
        m_Partner.Write_r0fa6(pw)
        Response(pw)

        Write_r05dd(pw)
        Response(pw)
    End Sub
    ''' <summary>
    ''' Refuses the item with a two-line NPC message naming the base partner item, then closes the
    ''' event.
    ''' </summary>
    Private Sub Macro_UnchangePartner(pw As PacketWriter, ItemID As Integer, ItemName As String, Target As Integer, X As Byte, Y As Byte)
        ChangePartnerCommon(pw, ItemID, Target, X, Y)

        Macro_SimpleNPCTalk(pw, {ItemName & "を装備していないと$R",
                                 "使用することができません。"})
        Write_r05dd(pw)

        Response(pw)
    End Sub
    ''' <summary>
    ''' Toggles the partner between its normal form and the form given by the used item. This works
    ''' only when the equipped partner's item ID matches the base item. Looks 0 means the normal
    ''' form, so using the item sets looks to ItemID and shows SealedMonster, and using it again
    ''' reverts to the base item's monster. It always returns True, so item use stops here even
    ''' after a refusal.
    ''' </summary>
    Private Function ChangePartner(pw As PacketWriter,
                                   ItemID As Integer, BaseItemElm As CsvItem, SealedMonster As Integer,
                                   Target As Integer, X As Byte, Y As Byte) As Boolean

        If m_Partner IsNot Nothing AndAlso m_Partner.m_Item.m_ItemID = BaseItemElm.m_ItemID Then
            If m_Partner.m_Item.m_Looks = 0 Then
                '変身する
                m_Partner.m_Item.m_Looks = ItemID
                m_Partner.m_EquipLooks(0) = SealedMonster
            Else
                '戻す
                m_Partner.m_Item.m_Looks = 0
                m_Partner.m_EquipLooks(0) = BaseItemElm.m_SealedMonster
            End If
            Macro_ChangePartner(pw, ItemID, m_Partner.m_Item, Target, X, Y)
        Else
            Macro_UnchangePartner(pw, ItemID, BaseItemElm.m_Name, Target, X, Y)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Handles partner-changing items. Only elements with spec "USE" qualify. Event 90000752 takes
    ''' the base partner from the element's partner ID. Event 90000808 picks one of two fixed base
    ''' items by the used item ID. Any other event leaves baseElm as Nothing and returns False.
    ''' </summary>
    Public Function Proc_s09c4_PTN(pr As PacketReader, pw As PacketWriter,
                               ItemID As Integer,
                               Index As Integer, Target As Integer, X As Byte, Y As Byte) As Boolean
        Dim elm = theApp.m_EcoItemFile.GetElement(ItemID)
        If elm IsNot Nothing AndAlso elm.m_SpecID = "USE" Then
            Dim baseElm As CsvItem = Nothing
            If elm.m_EventID = 90000752 Then
                baseElm = theApp.m_EcoItemFile.GetElement(elm.m_PartnerID)
            ElseIf elm.m_EventID = 90000808 Then
                If ItemID = 10166901 Then
                    baseElm = theApp.m_EcoItemFile.GetElement(10166900)
                Else
                    baseElm = theApp.m_EcoItemFile.GetElement(10167200)
                End If

            End If

            If baseElm IsNot Nothing Then
                Return ChangePartner(pw, ItemID, baseElm, elm.m_SealedMonster, Target, X, Y)
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Opens the warehouse menu for event 11000618 and stores it as the pending menu. Other event
    ''' IDs sent here get no reply.
    ''' </summary>
    Public Sub Proc_s05e6_WH(EventID As Integer, X As Byte, Y As Byte, pw As PacketWriter)
        Select Case EventID
            Case 11000618
                Write_r05dc(pw) '05DC 没入時にセットされる
                Response(pw)
                pw.Init(1511)
                pw.WD(EventID).WD(0)
                Response(pw)
                m_Session.m_MenuID = EventID
                pw.Init(1526)
                pw.WriteHex("1f e5 be a1  e7 94 a8 e3 81 8c e3 81")
                pw.WriteHex("8a e3 81 82 e3 82 8a e3  81 a7 e3 81 99 e3 81 8b")
                pw.WriteHex("ef bc 9f 00 07 00 01 02  03 04 05 06 07 12 e8 b2")
                pw.WriteHex("b7 e3 81 84 e7 89 a9 e3  82 92 e3 81 99 e3 82 8b")
                pw.WriteHex("0c e7 89 a9 e3 82 92 e5  a3 b2 e3 82 8b 1b e9 8a")
                pw.WriteHex("80 e8 a1 8c e3 81 ab e3  81 8a e9 87 91 e3 82 92")
                pw.WriteHex("e9 a0 90 e3 81 91 e3 82  8b 21 e9 8a 80 e8 a1 8c")
                pw.WriteHex("e3 81 8b e3 82 89 e3 81  8a e9 87 91 e3 82 92 e5")
                pw.WriteHex("bc 95 e3 81 8d e5 87 ba  e3 81 99 1b e5 80 89 e5")
                pw.WriteHex("ba ab e3 82 92 e4 bd bf  e3 81 86 ef bc 88 e7 84")
                pw.WriteHex("a1 e6 96 99 ef bc 89 30  e3 80 8e e3 82 b8 e3 83")
                pw.WriteHex("a5 e3 82 a8 e3 83 ab e3  83 bb e3 82 b4 e3 83 bc")
                pw.WriteHex("e3 83 ab e3 83 89 e3 80  8f e3 82 92 e5 8f 96 e3")
                pw.WriteHex("82 8a e6 89 b1 e3 81 86  0f e4 bd 95 e3 82 82 e3")
                pw.WriteHex("81 97 e3 81 aa e3 81 84  01 00 00 00 00 00 00")
                Response(pw)

        End Select

    End Sub

    ''' <summary>
    ''' Opens the warehouse on its first tab whatever MenuIndex is. Resetting m_WHTabIndex makes the
    ''' later tab and transfer handlers use m_Warehouse1.
    ''' </summary>
    Public Sub Proc_s05f7_WH(MenuIndex As Byte, pw As PacketWriter)
        m_WHTabIndex = 0
        pw.Init(1528)
        pw.WB(0)
        Response(pw)


        pw.Init(1519)
        pw.WriteHex("00 00 08 0c  00 00 00 00 00 64 32")
        Response(pw)

        SendWarehouseContent(pw)
    End Sub

    ''' <summary>
    ''' Switches the warehouse tab. Asking for the tab already shown sends nothing. A code that
    ''' matches no tab is still stored, and after that the content and transfer handlers return
    ''' without replying.
    ''' </summary>
    Public Sub Proc_s09fe(pr As PacketReader, pw As PacketWriter)
        'warehouse tab index
        Dim TargetTabIndex As Integer
        TargetTabIndex = pr.ReadInt32
        If TargetTabIndex = m_WHTabIndex Then Return
        m_WHTabIndex = TargetTabIndex
        SendWarehouseContent(pw)

    End Sub

    ''' <summary>
    ''' Returns Nothing for any tab code other than the four constants. Every caller checks for that
    ''' before doing anything.
    ''' </summary>
    Private Function GetTargetWarehouse() As ItemList
        Select Case m_WHTabIndex
            Case WH_LOC_TAB1
                Return m_Warehouse1
            Case WH_LOC_TAB2
                Return m_Warehouse2
            Case WH_LOC_TAB3
                Return m_Warehouse3
            Case WH_LOC_TAB4
                Return m_Warehouse4
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Sends a tab's contents in bulk mode: the 2550 header with tab and item count, one 09F8 per
    ''' item, then 2553. BulkFlush sends them together. An empty tab still gets the header and the
    ''' end packet.
    ''' </summary>
    Private Sub SendWarehouseContent(pw As PacketWriter)
        Dim TargetWarehouse = GetTargetWarehouse()
        If TargetWarehouse Is Nothing Then Return

        Dim DataCount As Integer = TargetWarehouse.Count
        BulkInit()
        pw.Init(2550)
        pw.WD(m_WHTabIndex)
        pw.WD(DataCount)
        pw.WD(300).WD(300)
        pw.WriteHex("0000000F")
        pw.WQ(100000000L)
        BulkResponse(pw)
        If DataCount > 0 Then
            For i = 0 To DataCount - 1
                TargetWarehouse(i).Write_r09F8(pw)
                BulkResponse(pw)
            Next
        End If
        pw.Init(2553)
        BulkResponse(pw)
        BulkFlush()

    End Sub

    'WH Cha->Bag
    Public Sub Proc_s09fa(pr As PacketReader, pw As PacketWriter)
        ' ItemNumInList is read to move the reader forward. The whole stack at FC is moved.
        Dim FC As Integer 'Wh FC
        Dim ItemNumInList As Short
        FC = pr.ReadInt32
        ItemNumInList = pr.ReadInt16

        Dim TargetWarehouse = GetTargetWarehouse()
        If TargetWarehouse Is Nothing Then Return

        Dim TargetSlot = TargetWarehouse.FindByIndex(FC)

        If TargetSlot IsNot Nothing Then
            ' The bag is checked for room before anything is removed, so a refusal (result -5)
            ' leaves both containers unchanged. Success is reported as 0 in packet 2555.
            If m_Character.m_Items.CheckAddItem(TargetSlot.m_ItemID, TargetSlot.m_Count) Then
                TargetWarehouse.Remove(TargetSlot)
                Dim UpGrade() As Item = Nothing
                Dim StackList() As Item = Nothing
                m_Character.m_Items.AddItem(TargetSlot, UpGrade, StackList)
                For Each it In UpGrade
                    it.Write_r09CF(pw)
                    Response(pw)
                Next
                For Each it In StackList
                    it.Write_r09D4(pw)
                    Response(pw)
                Next
                pw.Init(2555)
                pw.WD(0)
                Response(pw)
            Else
                pw.Init(2555)
                pw.WD(-5)
                Response(pw)
            End If

        End If

    End Sub


    'WH Bag->Cha
    Public Sub Proc_s09fc(pr As PacketReader, pw As PacketWriter)
        ' Same flow as Proc_s09fa in the other direction: the item is checked against the
        ' warehouse, then moved out of the bag, and the outcome is reported in 2557.
        Dim FC As Integer 'Bag FC
        Dim ItemNumInList As Short
        FC = pr.ReadInt32
        ItemNumInList = pr.ReadInt16

        Dim TargetWarehouse = GetTargetWarehouse()
        If TargetWarehouse Is Nothing Then Return

        Dim TargetSlot = m_Character.m_Items.FindByIndex(FC)

        If TargetSlot IsNot Nothing Then
            If TargetWarehouse.CheckAddItem(TargetSlot.m_ItemID, TargetSlot.m_Count) Then
                m_Character.m_Items.Remove(TargetSlot)


                Dim UpGrade() As Item = Nothing
                Dim StackList() As Item = Nothing
                TargetWarehouse.AddItem(TargetSlot, UpGrade, StackList)

                ' Merged and newly created warehouse entries are both sent as warehouse rows
                ' (09F8), and then the bag entry is removed with 2510.
                For Each it In UpGrade.Concat(StackList)
                    it.Write_r09F8(pw)
                    Response(pw)
                Next

                Write_r09ce(pw, FC)

                pw.Init(2557)
                pw.WD(0) '*idx
                Response(pw)
            Else
                pw.Init(2557)
                pw.WD(-5)
                Response(pw)
            End If

        End If

    End Sub
    Public Sub New(s As System.Net.Sockets.Socket,
                   callback As System.AsyncCallback)
        MyBase.New(s, callback)
    End Sub

    ''' <summary>
    ''' Handles the encrypted handshake before login completes. The first 32-bit field is the length
    ''' of the encoded part, the next 32-bit field is skipped, and the data from offset 8 is
    ''' decoded. The second 16-bit field of the decoded data chooses the reply.
    ''' </summary>
    Protected Overrides Sub ProcessLogin()
        Dim Unknown1 As Integer
        Dim PlaneLength As Integer
        Dim PlanePacketType As Short
        Dim SecPlanePacketType As Short
        Dim pr As New PacketReader(m_RecieveBuffer)
        PlaneLength = pr.ReadInt32()
        Unknown1 = pr.ReadInt32()

        Dim PlaneData() As Byte = m_Crypt.Decode(m_RecieveBuffer, 8, PlaneLength)

        pr = New PacketReader(PlaneData)

        PlanePacketType = pr.ReadInt16()
        SecPlanePacketType = pr.ReadInt16()

        Dim pw As New PacketWriter()

        ' The first 16-bit field is used as the dump length minus two, so the logged span includes
        ' that field.
        PacketDumpLog("S", PlaneData, 0, PlanePacketType + 2)

        Select Case SecPlanePacketType
            ' The version check echoes the two 32-bit values it received in reply 11, then sends
            ' fixed reply 15.
            Case 10
                'verCheck
                pw.Init(11)
                pw.Write(pr.ReadInt32())
                pw.Write(pr.ReadInt32())
                Response(pw)

                pw.Init(15)
                pw.WriteHex("2c ae 9f ad")
                pw.WriteHex("77 41 f1 e0")
                Response(pw)

            ' Account login replies with the account number, fixed bytes, and a seconds count from
            ' the code's 1970 epoch date to the local clock moved back nine hours. Only account
            ' number 0 marks login as complete.
            Case 16
                Dim AccountNo As Integer = PrepareAccount(pr)
                pw.Init(17)
                pw.Write(AccountNo)
                pw.WriteHex("01 00")
                pw.WD(CInt(New DateTimeOffset(Now.AddHours(-9)).Subtract(New DateTimeOffset(New Date(1970, 1, 1, 0, 0, 0))).TotalSeconds))

                Response(pw)

                If AccountNo = 0 Then
                    m_NegotiationState = NegotiationState_E.Login_Complete
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Walks a decoded buffer holding several frames. Each frame starts with a 16-bit big-endian
    ''' length that does not count its own two bytes. For example, bytes 00 06 make a frame 8 bytes
    ''' long, and the next frame starts 8 bytes later. A length of 0 stops the loop early.
    ''' </summary>
    Protected Overrides Sub ProcessData(PlaneSize As Integer, Data() As Byte)
        Dim i As Integer
        Dim pw As New PacketWriter()
        i = 0
        Do
            Dim SecPlanePacketType As Short

            Dim PlaneLen As Integer = Data(i) * 256 + Data(i + 1)
            If PlaneLen = 0 Then Exit Do
            Dim pr As New PacketReader(Data, i, PlaneLen + 2)

            ' The length is read again through the reader, and this value sets how far i moves
            ' forward.
            PlaneLen = pr.ReadInt16()
            SecPlanePacketType = pr.ReadInt16()

            PacketDumpLog("S", Data, i, PlaneLen + 2)


            Select Case SecPlanePacketType
                ' These frame types are matched on purpose so that they produce no reply and skip
                ' the garden dispatcher.
                Case 31

                Case 28 'ping
                    pw.Init(29)
                    Response(pw)
                Case 30
                    ' On logout, a character still inside a garden instance is moved back to the
                    ' rope's map and cell before the account closes, so the stored position is on
                    ' the map where the rope was placed.
                    If m_Session.m_FGID Then
                        If m_Character.m_MapID <> m_Session.m_FGRopeMapID Then
                            m_Character.m_MapID = m_Session.m_FGRopeMapID
                            m_Character.m_GridPos.X = m_Session.m_FGRopeX
                            m_Character.m_GridPos.Y = m_Session.m_FGRopeY
                        End If
                    End If
                    m_Session.CloseAccount()

                ' Toggles sitting and standing. The flag is flipped after the matching packet is
                ' built, and Response sends that packet.
                Case 5050 'State50
                    If m_Character.m_IsStand Then
                        m_Character.Write_r1397(pw)
                        m_Character.m_IsStand = False
                    Else
                        m_Character.Write_r121c(pw, 111, 1)
                        m_Character.m_IsStand = True
                    End If
                    Response(pw)

                Case 50
                    pw.Init(51)
                    Response(pw)

                Case &H1FD '[509]
                    Proc_s01fd(pr, pw)

                Case 60, 5063

                Case &HFA5 '[4005]
                    Proc_s0fa5(pr, pw)

                Case &H11FE '[4606]
                    Proc_s11fe(pr, pw)

                Case 55
                    m_Character.Write_r09e9(pw)
                    Response(pw)
                    m_Character.Write_r157C(pw)
                    Response(pw)
                    m_Character.Write_r021c(pw)
                    Response(pw)
                    Macro_WriteSkill(pw)

                Case &H20C '[524]
                    Proc_s020c(pr, pw)

                Case 4635
                    Proc_s121b(pr, pw)
                Case 4637
                    pw.Init(4638)
                    pw.WD(m_Character.m_InstanceId)
                    pw.WW(pr.ReadInt16())
                    Response(pw)

                Case 7435
                    pw.Init(7436)
                    pw.WD(m_Character.m_InstanceId)
                    pw.WB(pr.ReadByte)
                    pw.WB(pr.ReadByte)
                    pw.WB(0)
                    Response(pw)


                Case 4630
                    'PocketWarp
                    pw.Init(4631)
                    pw.WD(m_Character.m_InstanceId)
                    pw.WD(pr.ReadInt32)
                    Response(pw)

                Case 4999
                    Proc_s1387(pr, pw)

                Case 2535 'r09e7
                    Proc_s09e7(pr, pw)
                Case 2530 'r09e2
                    Proc_s09e2(pr, pw)
                Case &H11F8 '[4600]
                    Proc_s11f8(pr, pw)

                Case 1510
                    Proc_s05e6(pr, pw)

                Case 1527
                    Proc_s05f7(pr, pw)

                ' Closes the current event with 1501 and nothing else.
                Case 2551
                    Write_r05dd(pw)
                    Response(pw)

                Case 2554
                    Proc_s09fa(pr, pw)
                Case 2556
                    Proc_s09fc(pr, pw)
                Case 2558
                    Proc_s09fe(pr, pw)

                Case 2500
                    Proc_s09c4(pr, pw)

                Case 2000
                    Proc_s07d0(pr, pw)
                ' Anything unmatched goes to the garden furniture dispatcher. Its False result for
                ' unknown types is not used.
                Case Else
                    ProcessData_FG(SecPlanePacketType, pr, pw)
            End Select

            ' Moves to the next frame. The loop ends once i reaches the decoded size.
            i += PlaneLen + 2

        Loop Until i >= PlaneSize

    End Sub

    ''' <summary>
    ''' Caches the selected character, which every handler uses without checking for Nothing.
    ''' </summary>
    Public Overrides Sub SetSession(value As Session)
        MyBase.SetSession(value)
        m_Character = value.GetSelectedCharacter
    End Sub

    ''' <summary>
    ''' Sends the skill list and a fixed 557 packet. Equip, unequip and map loading all call it
    ''' after changing the character.
    ''' </summary>
    Private Sub Macro_WriteSkill(pw As PacketWriter)
        m_Character.Write_r0226(pw, 1)
        Response(pw)

        pw.Init(557)
        pw.WriteHex("03 27 74 27  75 27 76")
        Response(pw)

    End Sub

    ''' <summary>
    ''' Plays a motion for the character. The partner, if any, gets the same motion first. For Act
    ''' 135 the partner is then switched to motion 113 without looping and the target is cleared.
    ''' For any other Act the partner receives the same motion a second time.
    ''' </summary>
    Public Sub Proc_s121b(pr As PacketReader, pw As PacketWriter)
        Dim Act As Short = pr.ReadInt16
        Dim LoopFlag As Byte = pr.ReadByte
        If Not (m_Partner Is Nothing) Then
            m_Partner.Write_r121c(pw, Act, LoopFlag)
            Response(pw)
        End If

        m_Character.Write_r121c(pw, Act, LoopFlag)

        Response(pw)

        If Act = 135 Then
            '立ち→座り (Loop=0: 座って待機)
            If Not (m_Partner Is Nothing) Then
                m_Partner.Write_r121c(pw, 113, 0)
                Response(pw)
            End If

            pw.Init(32) 'untarget
            pw.WriteByte(0)
            Response(pw)

        Else
            'Echo
            If Not (m_Partner Is Nothing) Then
                m_Partner.Write_r121c(pw, Act, LoopFlag)
                Response(pw)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Plays a motion picked on the local interface, with no partner echo.
    ''' </summary>
    Public Sub UI_ExtMortion(Mortion As Short, LoopFlag As Byte)
        Dim pw As New PacketWriter()
        m_Character.Write_r121c(pw, Mortion, LoopFlag)
        Response(pw)
    End Sub

    Public Sub UI_OpenWarehouse()
        Dim pw As New PacketWriter()

        Write_r05dc(pw)
        Response(pw)
        Proc_s05f7_WH(0, pw)

    End Sub

    ''' <summary>
    ''' Metamorphose toggles the form. Clearing the flag when a different form is requested makes
    ''' that call switch to the new form instead of ending the current one. For example, while
    ''' transformed as A, asking for B gives B, and asking for A again ends the transformation.
    ''' </summary>
    Public Sub UI_Metamorphose(PartnerID As Integer)
        Dim pw As New PacketWriter()
        If m_Character.m_IsMetamorphose AndAlso (m_Character.m_EquipLooks(0) <> PartnerID) Then
            'ペットに変身中にアイテム変更(着替えも含む)すると解除される
            m_Character.m_IsMetamorphose = False
        End If
        Metamorphose(pw, m_Character.m_InstanceId, 2443, PartnerID)
    End Sub

    ''' <summary>
    ''' Sends the transformation skill effect, toggles the form (PartnerID when not transformed, 0
    ''' when transformed), then sends the updated looks and the skill result. A second 021c is sent
    ''' only when the character ends up transformed.
    ''' </summary>
    Private Sub Metamorphose(pw As PacketWriter,
                           InstanceID As Integer,
                           SkillID As Short,
                           PartnerID As Integer
                           )
        pw.Init(5001)
        pw.WriteShort(SkillID)
        pw.WriteByte(0)
        pw.Write(InstanceID)
        pw.Write(113)        'Num1
        pw.Write(InstanceID) 'Num2
        pw.WriteShort(-1)    'Num3
        pw.WriteHex("01 03") 'NumA1
        Response(pw)

        If Not m_Character.m_IsMetamorphose Then
            m_Character.SetMetamorphose(PartnerID)
        Else
            m_Character.SetMetamorphose(0)
        End If

        m_Character.Write_r020d(pw)
        Response(pw)

        pw.Init(5015)
        pw.WriteShort(SkillID)
        pw.WriteByte(0)
        pw.Write(InstanceID)
        pw.WriteShort(1) 'Num1
        pw.WriteHex("05 00 00 00 00 01")
        Response(pw)

        m_Character.Write_r021c(pw)
        Response(pw)

        If m_Character.m_IsMetamorphose Then
            m_Character.Write_r021c(pw)
            Response(pw)
        End If

    End Sub

    Public Sub UI_ChangeLooks()
        Dim pw As New PacketWriter()
        m_Character.Write_r020d(pw)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Handles skill use. Only skill 2443 gets a reply. Cast on oneself while transformed or with a
    ''' partner out, it transforms using the partner's current looks, or 0 with no partner. In every
    ''' other case a 5001 packet with flag &amp;H1F and -1 targets is sent.
    ''' </summary>
    Public Sub Proc_s1387(pr As PacketReader, pw As PacketWriter)
        Dim SkillID As Short = pr.ReadInt16
        Dim Target1 As Integer = pr.ReadInt32
        Dim Target2 As Short = pr.ReadInt16
        Dim Target3 As Byte = pr.ReadByte
        Dim Target4 As Short = pr.ReadInt16

        If SkillID = 2443 Then
            '変身
            If Target1 = m_Character.m_InstanceId Then
                If m_Character.m_IsMetamorphose OrElse (m_Partner IsNot Nothing) Then
                    '変身解除
                    Metamorphose(pw, Target1, SkillID, If(m_Partner Is Nothing, 0, m_Partner.m_EquipLooks(0)))
                    Return
                End If
            End If

            pw.Init(5001)
            pw.WriteShort(SkillID)
            pw.WriteByte(&H1F)
            pw.Write(Target1)
            pw.Write(-1)
            pw.Write(-1)
            pw.WriteShort(-1) 'Num3
            pw.WriteHex("01 03") 'NumA1
            Response(pw)

        End If
    End Sub


    ''' <summary>
    ''' Full player status set: this adds 0221, 021c and 157C in front of the 0212, 0217, 0223 and
    ''' 0230 packets.
    ''' </summary>
    Private Sub Macro_WritePlayerState0(pw As PacketWriter)
        m_Character.Write_r0221(pw)
        Response(pw)

        m_Character.Write_r021c(pw)
        Response(pw)

        m_Character.Write_r157C(pw)
        Response(pw)

        m_Character.Write_r0212(pw)
        Response(pw)

        m_Character.Write_r0217(pw)
        Response(pw)
        m_Character.Write_r0223(pw)
        Response(pw)
        m_Character.Write_r0230(pw)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Shorter status refresh after equipment changes. It does not send 0230, so callers send it
    ''' themselves when needed.
    ''' </summary>
    Private Sub Macro_WritePlayerState1(pw As PacketWriter)
        m_Character.Write_r0212(pw)
        Response(pw)
        m_Character.Write_r0217(pw)
        Response(pw)

        m_Character.Write_r0223(pw)
        Response(pw)
    End Sub

    ''' <summary>
    ''' Answers a looks request only when it names the current partner.
    ''' </summary>
    Public Sub Proc_s020c(pr As PacketReader, pw As PacketWriter)
        Dim TargetID As Integer
        TargetID = pr.ReadInt32
        If m_Partner.m_InstanceId = TargetID Then
            m_Partner.Write_r020d(pw)
            Response(pw)
            m_Partner.Write_r217b(pw)

            Response(pw)
        End If
    End Sub

    Public Sub Proc_s09e7(pr As PacketReader, pw As PacketWriter)
        '2507 装備 2019-02-03 ok
        Dim InstanceID As Integer = pr.ReadInt32
        ' Only the item's index and the target position are read. The equip slot comes from the
        ' item's data element, so TargetPos is not used further.
        Dim TargetPos As Byte = pr.ReadByte
        Dim TargetItemElm As CsvItem

        Dim TargetItem = m_Character.GetIndexedItem(InstanceID)
        If TargetItem Is Nothing Then Return

        TargetItemElm = theApp.m_ItemManager.GetElement(TargetItem.m_ItemID)
        Dim SlotType = TargetItemElm.GetEquipPos

        ' Items with no equip slot are ignored and no reply is sent.
        If SlotType = CsvItem.EQ_POS.EQ_UNKNOWN Then Return

        Dim CheckedItem As Boolean = True

        ' Every equipped item that conflicts with the new one is unequipped first. Each one gets
        ' its own unequip packets, sent before the equip reply.
        For Each Check As Item In m_Character.m_Items
            If Check.m_StoragePos >= Item.StoragePos.SP_EquipFirst AndAlso Check.m_StoragePos <= Item.StoragePos.SP_EquipLast Then

                Dim AssignedEqItemElm = theApp.m_ItemManager.GetElement(Check.m_ItemID)

                If AssignedEqItemElm IsNot Nothing AndAlso TargetItemElm.IsConflict(AssignedEqItemElm) Then
                    Macro_WriteRejectEquip(pw, Check.m_Index)
                End If

            End If

        Next

        Dim StoragePos = Item.GetStoragePos(SlotType)

        ' The partner slot does not go into the equip array. A RIDE_PARTNER item becomes the ride,
        ' and any other partner item creates a new Partner placed next to the character.
        If SlotType = CsvItem.EQ_POS.EQ_POS_PARTNER Then

            If TargetItemElm.m_SpecID = "RIDE_PARTNER" Then
                m_Character.SetRidePartner(TargetItemElm)
            Else
                m_Partner = Partner.Create(TargetItem, TargetItemElm)
                m_Partner.InitPos(m_Character)
            End If


        Else
            m_Character.Equip(SlotType) = TargetItem.m_ItemID
            m_Character.EquipToLooks()
        End If

        Macro_WritePlayerState1(pw)
        Macro_WriteSkill(pw)

        ' The storage position is changed only after the status packets, and packet 2536 reports
        ' the new position to the client.
        TargetItem.m_StoragePos = StoragePos
        pw.Init(2536)
        pw.Write(TargetItem.m_Index)
        pw.WriteByte(TargetItem.m_StoragePos) 'Stor
        pw.WriteHex("00 00 00 00 01")
        Response(pw)

        m_Character.Write_r09e9(pw)
        Response(pw)
        m_Character.Write_r0230(pw)
        Response(pw)

        ' Equipping into the partner slot also sends two fixed status packets for the item. The
        ' partner is spawned only for spec "PARTNER", so a ride sends no spawn.
        If SlotType = CsvItem.EQ_POS.EQ_POS_PARTNER Then

            pw.Init(8570)
            pw.WD(InstanceID)
            pw.WriteHex("6A 00000005 016E 0600 00A6 57F9 8802 A657 F988 0005 050000060064646400140000000000000000")
            Response(pw)

            pw.Init(8571)
            pw.WD(InstanceID)
            pw.WriteHex("03 00003D62 0000012C 00000000 1301C2035803580358039303930393048305680034024E001E01FA0161010000BD006B02040307")
            Response(pw)

            If TargetItemElm.m_SpecID = "PARTNER" Then

                Macro_WritePartner(pw)

            End If

        End If


    End Sub

    ''' <summary>
    ''' Unequips the slot index given by the fourth byte. The other bytes are read only to move the
    ''' reader forward. The status, skill and equipment refreshes follow.
    ''' </summary>
    Public Sub Proc_s09e2(pr As PacketReader, pw As PacketWriter)
        Dim CS As Byte = pr.ReadByte
        Dim MvS As Byte = pr.ReadByte
        Dim BGMI As Byte = pr.ReadByte

        Dim TargetIndex As Integer

        TargetIndex = pr.ReadByte

        Dim CSH As Byte = pr.ReadByte
        Dim MvSH As Byte = pr.ReadByte
        Dim BGMIH As Byte = pr.ReadByte

        Macro_WriteRejectEquip(pw, TargetIndex)

        Macro_WritePlayerState1(pw)

        Macro_WriteSkill(pw)

        m_Character.Write_r09e9(pw)
        Response(pw)
        m_Character.Write_r0230(pw)
        Response(pw)
    End Sub


    ''' <summary>
    ''' Unequips one item. It is moved back to the body, and its slot is looked up in the second
    ''' item table. When that table lacks the item it is treated as a partner-slot item, and a
    ''' RIDE_PARTNER ends the ride. When neither table knows the item, SlotType keeps its default
    ''' value.
    ''' </summary>
    Private Sub Macro_WriteRejectEquip(pw As PacketWriter, Index As Integer)
        Dim SlotType As CsvItem.EQ_POS
        Dim ItemElm As CsvItem
        Dim rideflag As Boolean = False

        Dim TargetItem = m_Character.GetIndexedItem(Index)
        TargetItem.m_StoragePos = Item.StoragePos.SP_Body
        ItemElm = theApp.m_EcoItem7File.GetElement(TargetItem.m_ItemID)
        If ItemElm IsNot Nothing Then
            SlotType = ItemElm.GetEquipPos
            If SlotType = CsvItem.EQ_POS.EQ_UNKNOWN Then
                Return
            End If
        Else
            ItemElm = theApp.m_EcoItemFile.GetElement(TargetItem.m_ItemID)
            If ItemElm IsNot Nothing Then
                SlotType = CsvItem.EQ_POS.EQ_POS_PARTNER
                If ItemElm.m_SpecID = "RIDE_PARTNER" Then

                    m_Character.SetRidePartner(Nothing)
                    rideflag = True
                End If
            End If
        End If

        ' The look is not recomputed while transformed, so the transformed appearance stays after
        ' the unequip.
        m_Character.Equip(SlotType) = 0
        If Not m_Character.m_IsMetamorphose Then
            m_Character.EquipToLooks()
        End If


        pw.Init(2531)
        pw.Write(TargetItem.m_Index)
        pw.WriteHex("00 02")
        Response(pw)

        'changeであって外すという概念はない（置き換えられているから外れた扱い） 
        pw.Init(2536)
        ' All-ones index with storage byte ff: nothing takes the freed slot.
        pw.WriteHex("ff ff ff ff  ff 01 00 00 00 01")
        Response(pw)

        ' A dismissed ride needs only an equipment refresh. A walking partner gets a despawn
        ' (4660), and the reference is dropped.
        If rideflag Then

            m_Character.Write_r09e9(pw)
            Response(pw)
        ElseIf SlotType = CsvItem.EQ_POS.EQ_POS_PARTNER AndAlso (m_Partner IsNot Nothing) Then
            pw.Init(4660)
            pw.Write(m_Partner.m_InstanceId)
            pw.WriteByte(0)
            Response(pw)
            m_Partner = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Move report: pixel X and Y, facing, and one more 16-bit value that is not used. The
    ''' character's grid position follows from these. Any move marks the character as standing, and
    ''' the partner is pointed at the new spot.
    ''' </summary>
    Private Sub Proc_s11f8(pr As PacketReader, pw As PacketWriter)
        Dim PX, PY, DIR, U1 As Short
        PX = pr.ReadInt16
        PY = pr.ReadInt16
        DIR = pr.ReadInt16
        U1 = pr.ReadInt16
        m_Location.X = PX
        m_Location.Y = PY
        m_Dir = DIR
        m_Character.SetGridLocation(m_Location, DIR)
        If Not m_Character.m_IsStand Then
            m_Character.m_IsStand = True
        End If
        ' Speed 10 is what Proc_s01fd sets on entering the world, so the first move after that
        ' raises the speed to 410 and sends it once.
        If m_Character.m_MoveSpeed = 10 Then
            '寝る：移動速度
            m_Character.m_MoveSpeed = 410
            m_Character.Write_r1239(pw)
            Response(pw)
        End If

        If m_Partner IsNot Nothing Then
            m_Partner.SetTarget(PX, PY)
        End If

    End Sub


    Private Sub Proc_s0fa5(pr As PacketReader, pw As PacketWriter)
    End Sub


    ''' <summary>
    ''' Enter-world sequence. It sends speed 10, a greeting line, every inventory entry, full player
    ''' status, skills, and a long series of fixed or zero-filled tables. The fields read first are
    ''' not used.
    ''' </summary>
    Public Sub Proc_s01fd(pr As PacketReader, pw As PacketWriter)
        pr.ReadInt32()
        pr.ReadByte()
        pr.ReadByte()

        '待機→通常
        m_Character.m_MoveSpeed = 10
        m_Character.Write_r1239(pw)
        Response(pw)

        pw.Init(1001)
        pw.Write(-1)
        pw.WriteTZSTR("あと24時間後にEPが増加します")
        Response(pw)

        pw.Init(4007)
        pw.Write(m_Character.m_InstanceId)
        pw.Write(2)
        pw.Write(0)
        Response(pw)
        pw.Init(6751)
        pw.Write(0)
        Response(pw)

        Dim i As Integer

        ' Sends one 0203 entry per bag item, in list order, before the status packets.
        For i = 0 To m_Character.m_Items.Count - 1
            m_Character.m_Items(i).Write_r0203(pw)
            Response(pw)
        Next

        pw.Init(515)
        pw.WriteHex("02 00")
        Response(pw)

        m_Character.Write_r01FF(pw)
        Response(pw)

        Macro_WritePlayerState0(pw)

        m_Character.Write_r1ce8(pw)
        Response(pw)
        m_Character.Write_r1d06(pw)
        Response(pw)


        Macro_WriteSkill(pw)

        pw.Init(4650)
        pw.WriteByte(0)
        Response(pw)

        m_Character.Write_r0235(pw)
        Response(pw)
        m_Character.Write_r0244(pw)
        Response(pw)
        m_Character.Write_r023A(pw)
        Response(pw)

        pw.Init(8916) 'Skill List
        pw.WriteHex("0c 00 01 00  02 00 03 00 04 00 05 00")
        pw.WriteHex("06 00 07 00 08 00 09 00  0a 00 0b 00 0c 0c 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00")
        Response(pw)

        pw.Init(2541)
        pw.Write(0)
        Response(pw)

        m_Character.Write_r196E(pw)
        Response(pw)

        m_Character.Write_r1bbc(pw, 0)
        Response(pw)
        m_Character.Write_r1bbc(pw, 1)
        Response(pw)

        pw.Init(605)
        pw.WriteByte(0)
        Response(pw)

        pw.Init(1685)
        pw.Write(0)
        pw.WriteByte(0)
        Response(pw)

        pw.Init(8800)
        pw.Write(-1)
        pw.Write(1)
        Response(pw)

        ' These tables start with their entry count (48 here, 20 below), followed by that many
        ' 32-bit zeros.
        pw.Init(8840)
        pw.WriteByte(48)
        For i = 0 To 48 - 1
            pw.Write(0)
        Next
        Response(pw)

        pw.Init(9120)
        pw.WriteByte(0)
        pw.WriteByte(0)
        pw.WriteByte(0)
        Response(pw)

        pw.Init(9545)
        pw.WriteHex("03 00 00 00  00 00 00 00 01 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 03 00 00")
        pw.WriteHex("00 00 00 00 00 01 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 0a 00  00 80 00 0f 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 04 00 02 0c 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 0a  00 00 80 00 0f 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 04 00 02 0c")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00")
        Response(pw)

        pw.Init(9230)
        pw.WriteHex("09 00 00 00  1c 00 00 00 19 00 00 00")
        pw.WriteHex("16 00 00 00 1e 00 00 00  13 00 00 00 1a 00 00 00")
        pw.WriteHex("15 00 00 00 1f 00 00 00  1d 09 00 00 00 00 00 00")
        pw.WriteHex("00 01 00 00 00 00 00 00  00 00 00 00 00 01 00 00")
        pw.WriteHex("00 01 00 00 00 00 00 00  00 00 00 00 00 00 00")
        Response(pw)

        m_Character.Write_r0236(pw)
        Response(pw)
        m_Character.Write_r0221(pw)
        Response(pw)

        pw.Init(8600)
        pw.WriteByte(20)
        For i = 0 To 20 - 1

            pw.Write(0)
        Next


        Response(pw)

    End Sub

    ''' <summary>
    ''' Runs when the client finishes loading a map. On either garden map it hands over to ShowFG2.
    ''' Elsewhere it refreshes equipment and skills, redraws the rope and its skill object if a
    ''' garden is summoned, sends fixed area packets, and respawns the partner.
    ''' </summary>
    Public Sub Proc_s11fe(pr As PacketReader, pw As PacketWriter)
        If m_Character.m_MapID = m_Session.m_FGMapID OrElse m_Character.m_MapID = m_Session.m_FGHouseMapID Then
            ShowFG2(pw)
            Return
        End If

        m_Character.Write_r09e9(pw)
        Response(pw)

        Macro_WriteSkill(pw)

        ' m_FGID is tested as a number, so any nonzero ID counts as a summoned garden.
        If m_Session.m_FGID Then
            pw.Init(5025)
            pw.WD(m_Session.m_FGSkillObjID)
            pw.WriteHex("2429")
            pw.WB(m_Session.m_FGRopeX).WB(m_Session.m_FGRopeY)
            pw.WriteHex("0000 01 00")
            Response(pw)

            Write_r0bb8(pw)
        End If

        pw.Init(1506)
        pw.WriteHex("01 01 12 af  72 01 00")
        Response(pw)

        ' Packet 5100 holds 50 pairs of zero 32-bit values, after a count byte of 50.
        pw.Init(5100)
        pw.WriteByte(50)
        For i = 0 To 50 - 1
            pw.Write(0)
            pw.Write(0)
        Next
        Response(pw)

        ' Before respawning, the partner is placed next to the character on the newly loaded map.
        If m_Partner IsNot Nothing Then
            m_Partner.InitPos(m_Character)
            Macro_WritePartner(pw)
        End If

    End Sub


    ''' <summary>
    ''' Both helpers only call Init. Callers send the packet with Response, 1500 to open an event
    ''' and 1501 to close it.
    ''' </summary>
    Public Sub Write_r05dc(pw As PacketWriter)
        pw.Init(1500)
    End Sub

    Public Sub Write_r05dd(pw As PacketWriter)
        pw.Init(1501)
    End Sub
    ''' <summary>
    ''' Moves the character to a map cell chosen on the local interface. It converts the cell to
    ''' pixel space with the map's own conversion, opens an event, and redraws.
    ''' </summary>
    Public Sub UI_MoveMap(MapID As Integer, GX As Byte, GY As Byte)
        m_Character.m_MapID = MapID
        m_Character.m_GridPos.X = GX
        m_Character.m_GridPos.Y = GY

        Dim m = theApp.m_MapManager.GetElement(MapID)
        m_Location = m.ToNormalLocation(New Point(GX, GY))
        Dim pw As New PacketWriter()
        Write_r05dc(pw)
        Response(pw)

        Macro_WriteMap(pw)

    End Sub

    'Set location, if warp, coord initialized before run this.
    Public Sub Macro_WriteMap(pw As PacketWriter)

        m_Character.Write_r0fa6(pw)
        Response(pw)

        m_Character.Write_r11fd(pw)

        Response(pw)

        pw.Init(4650)
        pw.WriteByte(0)
        Response(pw)

        Macro_WritePlayerState1(pw)
        m_Character.Write_r0230(pw)
        Response(pw)

        If m_Partner IsNot Nothing Then
            m_Partner.InitPos(m_Character)
            Macro_WritePartner(pw)
        End If

    End Sub

    ''' <summary>
    ''' Event clicks are sent to the garden handler for five fixed IDs. All other IDs go to the
    ''' warehouse handler, which only reacts to its own event ID.
    ''' </summary>
    Public Sub Proc_s05e6(pr As PacketReader, pw As PacketWriter)
        Dim EventID As Integer = pr.ReadInt32
        Dim x As Byte = pr.ReadByte
        Dim y As Byte = pr.ReadByte

        Select Case EventID
            Case 10000313, 10000315, 10000316, 12001110, 12001112
                Proc_s05e6_FG(EventID, x, y, pw)
            Case Else
                Proc_s05e6_WH(EventID, x, y, pw)

        End Select

    End Sub

    ''' <summary>
    ''' The garden menus get the choice first. The warehouse opens only when the garden handler
    ''' leaves a menu ID pending.
    ''' </summary>
    Public Sub Proc_s05f7(pr As PacketReader, pw As PacketWriter)
        Dim MenuIndex As Byte = pr.ReadByte

        If Not Proc_s05f7_FG(MenuIndex, pw) Then
            Proc_s05f7_WH(MenuIndex, pw)
        End If
    End Sub

    ''' <summary>
    ''' Steps the partner towards its target. A packet is sent only when Move reports that it wrote
    ''' one.
    ''' </summary>
    Public Sub MovePartner()
        Dim pw As New PacketWriter()
        If m_Partner IsNot Nothing Then
            If m_Partner.Move(pw) Then
                Response(pw)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Item use: the garden summon items first, then partner-changing items. Anything else,
    ''' including items neither handler accepts, gets a failure reply. An unknown item index gets no
    ''' reply at all.
    ''' </summary>
    Public Sub Proc_s09c4(pr As PacketReader, pw As PacketWriter)
        Dim TargetItemInstanceID As Integer = pr.ReadInt32
        Dim TargetID As Integer = pr.ReadInt32
        Dim ThisX As Byte = pr.ReadByte
        Dim ThisY As Byte = pr.ReadByte

        Dim TargetItem As Item
        TargetItem = m_Character.GetIndexedItem(TargetItemInstanceID)
        If TargetItem Is Nothing Then Return

        If Proc_s09c4_FG(pr, pw, TargetItem, TargetItemInstanceID, TargetID, ThisX, ThisY) Then Return

        If Proc_s09c4_PTN(pr, pw, TargetItem.m_ItemID, TargetItemInstanceID, TargetID, ThisX, ThisY) Then Return


        pw.Init(2501)
        pw.WD(-1) 'NeverFound
        pw.WW(-100) 'Empty
        pw.WD(m_Character.m_InstanceId)
        pw.WD(-1)
        pw.WD(-1)
        pw.WB(255).WB(255)
        pw.WW(0)
        pw.WB(0) 'Effect
        Response(pw)
    End Sub

    Public Sub UI_ClearItemInventory()
        Dim pw As New PacketWriter()
        'empty all
        BulkInit()
        ' Walks backwards so that RemoveAt does not shift entries that have not been checked yet.
        ' Only items in the body storage position are removed, so equipped and stored items stay.
        For i = m_Character.m_Items.Count - 1 To 0 Step -1
            Dim x As Item = m_Character.m_Items(i)
            If x.m_StoragePos = Item.StoragePos.SP_Body Then
                Write_r09ce(pw, x.m_Index)
                m_Character.m_Items.RemoveAt(i)
                BulkResponse(pw)
            End If
        Next
        BulkFlush()

    End Sub

    ''' <summary>
    ''' Adds items from two parallel arrays, ItemID(i) with Count(i). It stops at the first item the
    ''' bag can't hold, and items added before that one stay added and reported.
    ''' </summary>
    Public Sub UI_AddItemInventory(ItemID() As Integer, Count() As Short)
        Dim pw As New PacketWriter()
        BulkInit()
        For i = 0 To ItemID.Count - 1
            If Not m_Character.m_Items.CheckAddItem(ItemID(i), Count(i)) Then Exit For
            Dim UpGrade() As Item = Nothing
            Dim StackList() As Item = Nothing
            m_Character.m_Items.AddItem(ItemID(i), Count(i), UpGrade, StackList)
            For Each it In UpGrade
                it.Write_r09CF(pw)
                BulkResponse(pw)
            Next
            For Each it In StackList
                it.Write_r09D4(pw)
                BulkResponse(pw)
            Next
        Next
        BulkFlush()
    End Sub

    Public Sub Import(s As String)
        Dim pw As New PacketWriter()

        ' The text is parsed into a separate Character, so the live character's equipment changes
        ' only through the steps below.
        Dim ic As New Character

        Dim tr As New System.IO.StringReader(s)
        ic.ImportDresserFile(tr)
        tr.Close()

        ' The imported data does not change the character's name.
        ic.chara_name = m_Character.chara_name

        ' The current looks are copied first, because the import compares the imported equipment
        ' against them.
        Dim CurrentChara As New Character
        CurrentChara.CopyLooks(m_Character)

        m_Character.CopyLooks(ic)


        m_Character.EquipToLooks()

        ' Lists imported equipment the character did not already wear and the second item table
        ' knows. Each entry becomes a new bag item below.
        Dim DresserDeleteList As New List(Of CsvItem)

        '2. Check Conflict Equiped item
        For i = 0 To ic.Equip.Length - 1
            If ic.Equip(i) <> 0 AndAlso Not (CurrentChara.Equip.Contains(ic.Equip(i))) Then
                Dim CheckList As CsvItem
                CheckList = theApp.m_EcoItem7File.GetElement(ic.Equip(i))
                If CheckList IsNot Nothing Then
                    DresserDeleteList.Add(CheckList)
                End If
            End If
        Next

        '3. Can holding? Reject
        If (m_Character.m_Items.Count + DresserDeleteList.Count) > 100 Then
            ' When the new items would take the bag past 100 entries, only the looks are refreshed
            ' and no items are added.
            UI_ChangeLooks()
            Return
        End If

        Dim EquipedList As New List(Of Item)

        ' Equipped items that conflict with any incoming piece are reported as unequipped with the
        ' same two packets used by Macro_WriteRejectEquip.
        For Each Check As Item In m_Character.m_Items

            If Check.m_StoragePos >= Item.StoragePos.SP_EquipFirst AndAlso Check.m_StoragePos <= Item.StoragePos.SP_EquipLast Then
                Dim AssignedEqItemElm = theApp.m_ItemManager.GetElement(Check.m_ItemID)

                For Each x In DresserDeleteList
                    If x.IsConflict(AssignedEqItemElm) Then
                        pw.Init(2531)
                        pw.Write(Check.m_Index)
                        pw.WriteHex("00 02")
                        Response(pw)

                        'changeであって外すという概念はない（置き換えられているから外れた扱い） 
                        pw.Init(2536)
                        pw.WriteHex("ff ff ff ff  ff 01 00 00 00 01")
                        Response(pw)
                    End If
                Next
            End If

        Next

        ' Each listed piece is added to the bag, reported, then moved into its equip slot and
        ' reported again with 2536.
        For Each xx In DresserDeleteList


            Dim EquipItem = m_Character.m_Items.AddItem(xx.m_ItemID)

            EquipItem.Write_r09D4(pw)
            Response(pw)

            EquipItem.m_StoragePos = Item.GetStoragePos(xx.GetEquipPos)
            pw.Init(2536)
            pw.Write(EquipItem.m_Index)
            pw.WriteByte(EquipItem.m_StoragePos)
            pw.WriteHex("00 00 00 00 01")
            Response(pw)
        Next

        UI_ChangeLooks()
    End Sub

    Public Function Export() As String
        Return m_Character.ExportDresserFile()
    End Function


    ''' <summary>
    ''' Drops Num of the item at FC. Equipped items are refused with status -11 and unknown items
    ''' with -2. Dropping exactly the stack count removes the entry. Any other Num is subtracted, so
    ''' a stack of 5 dropped by 2 keeps 3.
    ''' </summary>
    Public Sub Proc_s07d0(pr As PacketReader, pw As PacketWriter)
        Dim FC As Integer
        Dim Num As Short
        FC = pr.ReadInt32
        Num = pr.ReadInt16


        Dim TargItem = m_Character.GetIndexedItem(FC)
        If TargItem Is Nothing Then Return

        If TargItem.m_StoragePos >= Item.StoragePos.SP_EquipFirst AndAlso TargItem.m_StoragePos <= Item.StoragePos.SP_EquipLast Then
            Write_r07d1(pw, -11)
            Return
        End If

        Dim TargItemElm = theApp.m_ItemManager.GetElement(TargItem.m_ItemID)
        If TargItemElm Is Nothing Then
            Write_r07d1(pw, -2)
            Return
        End If

        pw.Init(1001)
        pw.WD(-1)
        pw.WriteTZSTR(TargItemElm.m_Name & "を" & Num.ToString & "個失いました")
        Response(pw)

        If Num = TargItem.m_Count Then
            m_Character.m_Items.Remove(TargItem)
            pw.Init(2510)
            pw.WD(FC)
            Response(pw)

        Else

            TargItem.m_Count -= Num

            TargItem.Write_r09CF(pw)
            Response(pw)

        End If


    End Sub

    ''' <summary>
    ''' Only the low byte of the status is sent. For example -11 And &amp;HFF is 245, followed by a
    ''' zero 32-bit value.
    ''' </summary>
    Public Sub Write_r07d1(pw As PacketWriter, Status As Integer)
        pw.Init(2001)
        pw.WB(Status And &HFF)
        pw.WD(0) '4 BYTE
        Response(pw)
    End Sub

End Class
