''' <summary>
''' Checks rules that need no server: equip slot and conflicts by item spec ID, conversion between
''' map coordinates and grid cells, a character's round trip through the dresser text format, and
''' the length-prefixed UTF-8 string format.
''' </summary>
Public Class RuleTests

    Private Shared Function Item(ByVal spec As String) As CsvItem
        Return New CsvItem With {.m_SpecID = spec}
    End Function

    <Fact>
    Public Sub EquipPositionAndConflict()
        Assert.Equal(CsvItem.EQ_POS.EQ_POS_TOPS, Item("BODYSUIT").GetEquipPos())
        Assert.Equal(CsvItem.EQ_POS.EQ_UNKNOWN, Item("USE").GetEquipPos())
        Assert.True(Item("BODYSUIT").IsConflict(Item("ARMOR_UPPER")))
        Assert.False(Item("SHOES").IsConflict(Item("SOCKS")))
        ' An item with no equip slot, such as USE, conflicts with nothing, not even EQ_ALLSLOT.
        Assert.False(Item("USE").IsConflict(Item("EQ_ALLSLOT")))
    End Sub

    <Fact>
    Public Sub MapGridConversion()
        Dim m As New SubSystem.Map(1, "x", 1)
        m.m_MapSize = New Size(10, 10)
        ' On a 10 by 10 map, (-500, 500) falls in cell (0, 0) and (250, -250) in cell (7, 7), and
        ' (7, 7) converts back to (250, -250).
        Assert.Equal(New Point(0, 0), m.ToGridLocation(New Point(-500, 500)))
        Assert.Equal(New Point(7, 7), m.ToGridLocation(New Point(250, -250)))
        Assert.Equal(New Point(250, -250), m.ToNormalLocation(New Point(7, 7)))
    End Sub

    <Fact>
    Public Sub DresserTextNameAndLooks()
        Dim c As New Character
        c.chara_name = "花子" : c.race = 1 : c.sex = 1 : c.face = 3 : c.hair = 7 : c.wig = -1 : c.wingcolor = 2
        Dim d As New Character
        ' Export and re-import through a StringReader must keep the name and all six looks fields,
        ' including wig -1.
        d.ImportDresserFile(New IO.StringReader(c.ExportDresserFile()))
        Assert.Equal("花子", d.chara_name)
        Assert.Equal(New Integer() {1, 1, 3, 7, -1, 2}, New Integer() {d.race, d.sex, d.face, d.hair, d.wig, d.wingcolor})
    End Sub

    <Fact>
    Public Sub TstrIsCountedUtf8AndDropsTrailingNul()
        Dim pw As New PacketWriter()
        pw.WriteTZSTR("飛空庭へ移動する")
        Dim b() As Byte = pw.ToArray()
        ' Eight characters of three UTF-8 bytes each make 24 bytes; the prefix 25 also counts the
        ' trailing NUL, which ReadTSTR drops.
        Assert.Equal(25, b(0))
        Assert.Equal("飛空庭へ移動する", New PacketReader(b).ReadTSTR())
    End Sub
End Class
