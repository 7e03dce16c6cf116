''' <summary>
''' Models a partner that follows a character. Create builds it from a sealed item and that item's
''' CSV row. InitPos then places it one grid cell beside its owner, and Move is polled to walk it
''' toward m_TargetLocation. Position is kept both as m_GridPos cells and as finer m_Location
''' coordinates, converted through the map's ToGridLocation and ToNormalLocation. Move carries
''' timing across calls in m_PreTickTime, and SetTarget changes the goal between polls. The Write_
''' methods fill a PacketWriter from partner state and fixed bytes.
''' </summary>
Public Class Partner
    Inherits CharacterBase

    ''' <summary>
    ''' Speed in location units per second; Move scales it by elapsed milliseconds, so 200 ms gives
    ''' 90 units.
    ''' </summary>
    Private Const C_PTN_SPEED As Int32 = 450

    ''' <summary>
    ''' Tick count of the last step. 0 means the clock is stopped, so the next Move that has to
    ''' travel only records the time.
    ''' </summary>
    Private m_PreTickTime As Int32
    Private m_TargetLocation As Point
    Private m_Location As Point
    Public m_Item As Item

    Public Shared Function Create(ByVal TargetItem As Item, ByVal ItemElm As CsvItem) As Partner
        Dim Result As New Partner

        Dim PartnerInfo As CsvPartnerInfo = theApp.GetPartnerManager().m_PartnerInfoFile.GetElement(ItemElm.m_SealedMonster)

        Result.m_InstanceId = theApp.GetNextInstanceID(EcoDresserverApp.InstanceIDSpec.Partner)
        Result.chara_name = ItemElm.m_Name
        Result.race = &HFF
        Result.form = &HFF
        Result.sex = &HFF
        Result.hair = -1
        Result.haircolor = &HFF
        Result.wig = -1
        Result.unknown2 = &HFF
        Result.face = -1
        Result.base_lv = 0
        Result.ex = 0
        Result.wing = 0
        Result.wingcolor = 0
        Result.m_EquipLooks(0) = PartnerInfo.m_PartnerID
        ' A nonzero m_Looks on the item replaces this look with the sealed monster from the looks
        ' item's own CSV row.
        If TargetItem.m_Looks <> 0 Then
            Dim LooksElm As CsvItem = theApp.m_ItemManager.GetElement(TargetItem.m_Looks)
            Result.m_EquipLooks(0) = LooksElm.m_SealedMonster
        End If
        Result.m_Item = TargetItem
        Result.chara_id = -1
        Result.m_PreTickTime = 0

        Return Result
    End Function

    ''' <summary>
    ''' Puts the partner on the cell next to c, one step per axis from c's direction, each clamped
    ''' to 0..255. Directions 5-7 lower X and 1-3 raise it, while 0, 1 and 7 lower Y and 3-5 raise
    ''' it. With c at (10,10), direction 1 gives (11,9) and direction 4 gives (10,11).
    ''' </summary>
    Public Sub InitPos(ByVal c As CharacterBase)


        m_MapID = c.m_MapID

        Dim Loc = c.m_GridPos
        Dim Dir = c.m_Dir
        Select Case Dir
            Case 5, 6, 7
                Loc.X -= 1
                If Loc.X < 0 Then
                    Loc.X = 0
                End If
            Case 1, 2, 3
                Loc.X += 1
                If Loc.X > &HFF Then
                    Loc.X = &HFF
                End If
        End Select
        Select Case Dir
            Case 0, 1, 7
                Loc.Y -= 1
                If Loc.Y < 0 Then
                    Loc.Y = 0
                End If
            Case 3, 4, 5
                Loc.Y += 1
                If Loc.Y > &HFF Then
                    Loc.Y = &HFF
                End If
        End Select
        m_GridPos = Loc
        m_Dir = Dir

        Dim MapElm = theApp.m_MapManager.GetElement(m_MapID)
        m_Location = MapElm.ToNormalLocation(m_GridPos)
        ' Aiming at the owner's own cell makes the first Move head back toward the owner.
        m_TargetLocation = MapElm.ToNormalLocation(c.m_GridPos)


    End Sub

    Public Sub SetTarget(ByVal X As Integer, ByVal Y As Integer)
        m_TargetLocation = New Point(X, Y)
    End Sub

    ''' <summary>
    ''' The fields go out in a fixed order. Hair, wig and face are written as shorts, which carry
    ''' their -1 values, and the rest as single bytes.
    ''' </summary>
    Private Sub WriteFundamental(ByVal pw As PacketWriter)
        pw.WriteByte(race)
        pw.WriteByte(form)
        pw.WriteByte(sex)
        pw.WriteShort(hair)
        pw.WriteByte(haircolor)
        pw.WriteShort(wig)
        pw.WriteByte(unknown2)
        pw.WriteShort(face)
        pw.WriteByte(base_lv)
        pw.WriteByte(ex)
        pw.WriteByte(wing)
        pw.WriteByte(wingcolor)

    End Sub
    ''' <summary>
    ''' Identity and appearance come first, followed by a fixed trailing block that does not depend
    ''' on the partner.
    ''' </summary>
    Public Sub Write_r020d(ByVal pw As PacketWriter)
        pw.Init(525) 
        pw.Write(m_InstanceId)
        pw.Write(chara_id)
        pw.WriteTZSTR(chara_name)
        WriteFundamental(pw)
        pw.WAD(m_EquipLooks)
        pw.WriteHex("03 00 00 00  00 00 00 03 00 00 00 00")
        pw.WriteHex("00 00 03 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 01 00 00 00 00  00 00 01 00 00 01 00 01")
        pw.WriteHex("00 00 00 00 03 e8 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("02 00 00 00 00 00 00 00  00 00 00 00 00 01 ff ff")
        pw.WriteHex("ff ff ff ff ff ff ff 00  00 00 00 00 00 00 ff ff")
        pw.WriteHex("ff ff 00 03 00 00 00 00  00 00 00 00 00 00 00 00")
    End Sub
    Public Sub Write_r217a(ByVal pw As PacketWriter)
        pw.Init(8570) 
        pw.WriteHex("00 00 00 56  41 00 00 02 ff 01 6e 04")
        pw.WriteHex("00 00 a8 03 fd 59 02 a8  03 fd 59 00 05 05 00 46")
        pw.WriteHex("06 64 00 64 00 00 32 03  df d3 08 03 ef 15 48")
    End Sub
    ''' <summary>
    ''' Needs m_Item to be set; only the item index and the m_HPMPSP array come from the partner,
    ''' and the remaining values are constant.
    ''' </summary>
    Public Sub Write_r217b(ByVal pw As PacketWriter)
        pw.Init(8571) 
        pw.WD(m_Item.m_Index)
        pw.WAD(m_HPMPSP)
        pw.WriteByte(19)
        pw.WriteShort(410)
        pw.WriteShort(159)
        pw.WriteShort(148)
        pw.WriteShort(151)
        pw.WriteShort(344)
        pw.WriteShort(333)
        pw.WriteShort(336)
        pw.WriteShort(14)
        pw.WriteShort(26)
        pw.WriteShort(50)
        pw.WriteShort(13)
        pw.WriteShort(29)
        pw.WriteShort(11)
        pw.WriteShort(123)
        pw.WriteShort(101)
        pw.WriteShort(103)
        pw.WriteShort(87)
        pw.WriteShort(379)
        pw.WriteShort(273)
    End Sub
    Public Sub Write_r218e(ByVal pw As PacketWriter)
        pw.Init(8590) 
        pw.Write(m_InstanceId)
        pw.WAD(m_HPMPSP)
        pw.WAD(m_MaxHPMPSP)
    End Sub

    ''' <summary>
    ''' Returns True only when the partner entered a new cell and pw has been filled with the
    ''' movement; every False return leaves pw untouched.
    ''' </summary>
    Public Function Move(ByVal pw As PacketWriter) As Boolean
        Dim MapElm = theApp.m_MapManager.GetElement(m_MapID)

        Dim CurrentGridPos = MapElm.ToGridLocation(m_TargetLocation)
        Dim NoMove As Boolean = (m_GridPos.X = CurrentGridPos.X AndAlso m_GridPos.Y = CurrentGridPos.Y)
        ' Being within 100 units on both axes counts as arrived and stops the clock. The exception
        ' is sharing the target's cell, where the partner keeps moving to step off it.
        If (Math.Abs(m_TargetLocation.X - m_Location.X) <= 100 AndAlso _
            Math.Abs(m_TargetLocation.Y - m_Location.Y) <= 100 AndAlso _
                NoMove = False) Then
            m_PreTickTime = 0
            Return False
        End If

        Dim TickTime = Environment.TickCount

        ' The first call after a stop only starts timing, so idle time never turns into one large
        ' jump.
        If m_PreTickTime = 0 Then
            m_PreTickTime = TickTime
            Return False
        End If

        ' Example: 300 ms at 450 units/s gives 135, which the cap below cuts to 100, so a long gap
        ' between polls never moves more than 100 units.
        Dim MoveLen = (C_PTN_SPEED * (TickTime - m_PreTickTime)) / 1000

        If MoveLen > 100 Then
            MoveLen = 100
        End If

        Dim MoveVecX As Int32 = m_TargetLocation.X - m_Location.X
        Dim MoveVecY As Int32 = m_TargetLocation.Y - m_Location.Y

        ' On the target's cell the X component is forced to -100, pushing the partner toward lower
        ' X. This also keeps dL nonzero, since any other route here needs an axis gap over 100.
        If NoMove = True Then
            MoveVecX = -100
        End If


        ' Scales the vector to length MoveLen; for example, a gap of (300, 400) with MoveLen 100
        ' gives a step of (60, 80).
        Dim dL = Math.Sqrt((MoveVecX ^ 2) + (MoveVecY ^ 2))
        MoveVecX = CInt((MoveVecX / dL) * MoveLen)
        MoveVecY = CInt((MoveVecY / dL) * MoveLen)

        m_PreTickTime = TickTime
        m_Location.X += MoveVecX
        m_Location.Y += MoveVecY

        Dim CurrentPos = MapElm.ToGridLocation(m_Location)
        ' A step that stays in one cell, or that changes cell only along its minor axis of travel,
        ' just updates m_Location and reports nothing.
        If (CurrentPos.X = m_GridPos.X AndAlso CurrentPos.Y = m_GridPos.Y) Then
            Return False
        End If
        If Math.Abs(MoveVecX) > Math.Abs(MoveVecY) AndAlso (CurrentPos.X) = m_GridPos.X Then
            Return False
        End If
        If Math.Abs(MoveVecX) < Math.Abs(MoveVecY) AndAlso (CurrentPos.Y) = m_GridPos.Y Then
            Return False
        End If

        ' The facing comes from the cell change. With X the same, it is 0 if Y grew and 4
        ' otherwise. With X larger, it is 6, 7 or 5 for Y the same, larger or smaller. With X
        ' smaller, it is 2, 1 or 3 in that order.
        If (m_GridPos.X = CurrentPos.X) Then
            If CurrentPos.Y > m_GridPos.Y Then
                m_Dir = 0
            Else
                m_Dir = 4
            End If
        ElseIf (m_GridPos.X < CurrentPos.X) Then
            If CurrentPos.Y = m_GridPos.Y Then
                m_Dir = 6
            ElseIf CurrentPos.Y > m_GridPos.Y Then
                m_Dir = 7
            Else
                m_Dir = 5
            End If
        ElseIf (m_GridPos.X > CurrentPos.X) Then
            If CurrentPos.Y = m_GridPos.Y Then
                m_Dir = 2
            ElseIf CurrentPos.Y > m_GridPos.Y Then
                m_Dir = 1
            Else
                m_Dir = 3
            End If
        End If

        m_GridPos = CurrentPos


        ' The packet carries the new cell's normal location, while m_Location keeps the exact
        ' position for the next step.
        Dim NewLocation = MapElm.ToNormalLocation(m_GridPos)

        pw.Init(&H11F9)
        pw.Write(m_InstanceId)
        pw.WW(CShort(NewLocation.X))
        pw.WW(CShort(NewLocation.Y))
        ' Turns the facing into 0..359 as Dir * 45 - 22 wrapped around; for example, Dir 0 gives
        ' 338 and Dir 2 gives 68.
        pw.WW( _
            CShort(((m_Dir * 45) - 22 + 360) Mod 360))
        pw.WW(7)

        Return True
    End Function


End Class
