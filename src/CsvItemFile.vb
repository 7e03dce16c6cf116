' Turns a Shift-JIS comma-separated item table into CsvItem objects and answers lookups and
' filters over them. CsvItemFile.Create parses each accepted row into a CsvItem and stores it
' twice: in m_Items, which keeps file order, and in m_Dict, keyed by item ID. Each CsvItem finds
' its equipment position and occupancy mask by searching the shared m_SpecIDPos table for its
' m_SpecID, and IsConflict compares the masks of two items. Filter and GetSpecIDList read only
' m_Items, so a filtered result has an empty m_Dict.
Imports System.Runtime.CompilerServices
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Public Class CsvItem

    ''' <summary>
    ''' One table row pairs a SpecID string with the position it equips to and an Occupy bit mask,
    ''' which IsConflict ANDs against another item's mask.
    ''' </summary>
    Public Structure T_SpecIDPos
        Dim SpecID As String
        Dim Pos As EQ_POS
        Dim Occupy As Integer
        Public Sub New(ByVal s As String, ByVal p As EQ_POS, ByVal O As Integer)
            SpecID = s
            Pos = p
            Occupy = O
        End Sub
    End Structure

    ''' <summary>
    ''' EQ_MAX comes right after the last real position, so it equals their count, 14. EQ_UNKNOWN is
    ''' set to -1 so it stays outside that range.
    ''' </summary>
    Public Enum EQ_POS
        EQ_POS_HEAD
        EQ_POS_HEAD_ACCE
        EQ_POS_FACE
        EQ_POS_FACE_ACCE
        EQ_POS_CHEST_ACCE
        EQ_POS_TOPS
        EQ_POS_BOTTOMS
        EQ_POS_BACKPACK
        EQ_POS_RIGHT
        EQ_POS_LEFT
        EQ_POS_SHOES
        EQ_POS_SOCKS
        EQ_POS_PARTNER
        EQ_POS_EFFECT
        EQ_MAX
        EQ_UNKNOWN = -1
    End Enum

    ''' <summary>
    ''' Linear search of m_SpecIDPos in which the first entry whose SpecID equals m_SpecID wins. VB
    ''' string equality treats Nothing as empty, so a Nothing or empty m_SpecID matches the final
    ''' Nothing entry and returns EQ_UNKNOWN, the same result as an unlisted SpecID.
    ''' </summary>
    Public Function GetEquipPos() As EQ_POS
        For i = 0 To m_SpecIDPos.Length - 1
            If m_SpecIDPos(i).SpecID = m_SpecID Then
                Return m_SpecIDPos(i).Pos
            End If
        Next
        Return EQ_POS.EQ_UNKNOWN
    End Function

    ''' <summary>
    ''' Uses the same search as GetEquipPos but returns the Occupy mask. An unlisted, empty or
    ''' Nothing SpecID gives 0, which can never conflict with anything.
    ''' </summary>
    Private Function GetOccupy() As Integer
        For i = 0 To m_SpecIDPos.Length - 1
            If m_SpecIDPos(i).SpecID = m_SpecID Then
                Return m_SpecIDPos(i).Occupy
            End If
        Next
        Return 0
    End Function


    ''' <summary>
    ''' Two items conflict when their masks share any bit. ARMOR_UPPER (&amp;H40) And BODYSUIT
    ''' (&amp;H7E) gives &amp;H40, so they conflict. SOCKS (2) And SHOES (4) gives 0, so they do
    ''' not. BOOTS (&amp;HC) And SHOES (4) gives 4, so they conflict.
    ''' </summary>
    Public Function IsConflict(ByVal TargetItem As CsvItem) As Boolean
        Return (GetOccupy() And TargetItem.GetOccupy()) <> 0
    End Function

    ''' <summary>
    ''' All items share this table. Because lookups stop at the first match, order matters only when
    ''' a SpecID is repeated. The final Nothing row gives the same not-found results as the
    ''' fall-through returns.
    ''' </summary>
    Shared m_SpecIDPos As T_SpecIDPos() = New T_SpecIDPos() {
        New T_SpecIDPos("ACCESORY_FACE", EQ_POS.EQ_POS_FACE, 2048),
        New T_SpecIDPos("ACCESORY_FINGER", EQ_POS.EQ_POS_LEFT, 256),
        New T_SpecIDPos("ACCESORY_HEAD", EQ_POS.EQ_POS_HEAD, 4096),
        New T_SpecIDPos("ACCESORY_NECK", EQ_POS.EQ_POS_CHEST_ACCE, 1024),
        New T_SpecIDPos("ARMOR_LOWER", EQ_POS.EQ_POS_BOTTOMS, &H30),
        New T_SpecIDPos("ARMOR_UPPER", EQ_POS.EQ_POS_TOPS, &H40),
        New T_SpecIDPos("AXE", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("BACKPACK", EQ_POS.EQ_POS_BACKPACK, 128),
        New T_SpecIDPos("BACK_DEMON", EQ_POS.EQ_POS_BACKPACK, 128),
        New T_SpecIDPos("BODYSUIT", EQ_POS.EQ_POS_TOPS, &H7E),
        New T_SpecIDPos("BOOK", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("BOOTS", EQ_POS.EQ_POS_SHOES, &HC),
        New T_SpecIDPos("BOW", EQ_POS.EQ_POS_LEFT, 256),
        New T_SpecIDPos("CARD", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("CLAW", EQ_POS.EQ_POS_RIGHT, 768),
        New T_SpecIDPos("COSTUME", EQ_POS.EQ_POS_RIGHT, &H187E),
        New T_SpecIDPos("DUALGUN", EQ_POS.EQ_POS_RIGHT, 768),
        New T_SpecIDPos("EFFECT", EQ_POS.EQ_POS_EFFECT, 8192),
        New T_SpecIDPos("EQ_ALLSLOT", EQ_POS.EQ_POS_TOPS, &H3FFF),
        New T_SpecIDPos("ETC_WEAPON", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("EXGUN", EQ_POS.EQ_POS_RIGHT, 828),
        New T_SpecIDPos("EXSWORD", EQ_POS.EQ_POS_RIGHT, 828),
        New T_SpecIDPos("FACEBODYSUIT", EQ_POS.EQ_POS_TOPS, &H187E),
        New T_SpecIDPos("FULLFACE", EQ_POS.EQ_POS_HEAD, &H1800),
        New T_SpecIDPos("GUN", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("HALFBOOTS", EQ_POS.EQ_POS_SHOES, &H1C),
        New T_SpecIDPos("HAMMER", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("HANDBAG", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("HELM", EQ_POS.EQ_POS_HEAD, 4096),
        New T_SpecIDPos("JOINT_SYMBOL", EQ_POS.EQ_POS_CHEST_ACCE, 1024),
        New T_SpecIDPos("LEFT_HANDBAG", EQ_POS.EQ_POS_LEFT, 256),
        New T_SpecIDPos("LONGBOOTS", EQ_POS.EQ_POS_SHOES, &H3C),
        New T_SpecIDPos("ONEPIECE", EQ_POS.EQ_POS_TOPS, 96),
        New T_SpecIDPos("OVERALLS", EQ_POS.EQ_POS_TOPS, &H78),
        New T_SpecIDPos("RAPIER", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("RIFLE", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("ROPE", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("SHIELD", EQ_POS.EQ_POS_LEFT, 256),
        New T_SpecIDPos("SHOES", EQ_POS.EQ_POS_SHOES, 4),
        New T_SpecIDPos("SHORT_SWORD", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("SLACKS", EQ_POS.EQ_POS_BOTTOMS, &H38),
        New T_SpecIDPos("SOCKS", EQ_POS.EQ_POS_SOCKS, 2),
        New T_SpecIDPos("SPEAR", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("STAFF", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("STRINGS", EQ_POS.EQ_POS_LEFT, 256),
        New T_SpecIDPos("SWORD", EQ_POS.EQ_POS_RIGHT, 512),
        New T_SpecIDPos("THROW", EQ_POS.EQ_POS_RIGHT, 256),
        New T_SpecIDPos("WEDDING", EQ_POS.EQ_POS_TOPS, &H371),
        New T_SpecIDPos("PARTNER", EQ_POS.EQ_POS_PARTNER, 1),
        New T_SpecIDPos("RIDE_PARTNER", EQ_POS.EQ_POS_PARTNER, 1),
        New T_SpecIDPos(Nothing, EQ_POS.EQ_UNKNOWN, 0)
    }

    Public m_ItemID As Integer
    Public m_PictID As Integer
    Public m_Name As String
    Public m_SpecID As String
    Public m_Stackable As Boolean
    Public m_EventID As Integer
    Public m_PartnerID As Integer
    Public m_SealedMonster As Integer
    Public m_Comment As String
    Public m_OneHandMotion As Short
    Public m_TwoHandMotion As Short

    Public Overrides Function ToString() As String
        ' Pads the ID to ten characters so names line up. For example, ID 123 gives "123" followed
        ' by seven spaces, then the name.
        Return m_ItemID.ToString.PadRight(10) & m_Name
    End Function
End Class


Public Class CsvItemFile

    ''' <summary>
    ''' These are zero-based field indexes. A row needs at least 176 fields for index 175, or
    ''' reading it throws and the whole row is skipped.
    ''' </summary>
    Const CSVPOS_ITEMID = 0
    Const CSVPOS_PICTID = 1
    Const CSVPOS_NAME = 3
    Const CSVPOS_SPEC_ID = 5
    Const CSVPOS_STACKABLE = 17
    Const CSVPOS_EVENTID = 25
    Const CSVPOS_PARTNERID = 167
    Const CSVPOS_SEALEDMONSTER = 168
    Const CSVPOS_1HMOTION = 169
    Const CSVPOS_2HMOTION = 170
    Const CSVPOS_COMMENT = 175

    ''' <summary>
    ''' m_Items keeps rows in file order, and m_Dict indexes the same objects by item ID for
    ''' GetElement.
    ''' </summary>
    Public m_Items As New Generic.List(Of CsvItem)
    Public m_Dict As New Generic.Dictionary(Of Integer, CsvItem)

    ''' <summary>
    ''' Parses the data as Shift-JIS with comma delimiters. A row is kept only when its first field
    ''' is numeric, so header rows or rows without an ID are skipped.
    ''' </summary>
    Shared Function Create(ByVal Data() As Byte) As CsvItemFile

        Dim MemStream As New MemoryStream(Data)
        Dim TFP As New TextFieldParser(MemStream, System.Text.Encoding.GetEncoding("SJIS"))

        Dim CsvItemFile As New CsvItemFile

        TFP.TextFieldType = FieldType.Delimited
        TFP.Delimiters = New String() {","}

        Do While Not TFP.EndOfData
            ' Any exception on a row discards just that row, and parsing continues. Examples are
            ' too few fields, a malformed line, or a motion value outside the Short range.
            Try
                Dim ReadBuff() As String = TFP.ReadFields()
                If IsNumeric(ReadBuff(CSVPOS_ITEMID)) Then

                    Dim ID As Integer = ReadBuff(CSVPOS_ITEMID)

                    ' m_Stackable is True only for the exact text "1". Non-numeric values in the
                    ' numeric fields become 0 through ConvertInteger and ConvertShort.
                    Dim CsvItem = New CsvItem() With {
                        .m_ItemID = ID,
                        .m_PictID = ConvertInteger(ReadBuff(CSVPOS_PICTID)),
                        .m_Name = ReadBuff(CSVPOS_NAME),
                        .m_SpecID = ReadBuff(CSVPOS_SPEC_ID),
                        .m_Stackable = ReadBuff(CSVPOS_STACKABLE) = "1",
                        .m_EventID = ConvertInteger(ReadBuff(CSVPOS_EVENTID)),
                        .m_PartnerID = ConvertInteger(ReadBuff(CSVPOS_PARTNERID)),
                        .m_SealedMonster = ConvertInteger(ReadBuff(CSVPOS_SEALEDMONSTER)),
                        .m_Comment = ReadBuff(CSVPOS_COMMENT),
                        .m_OneHandMotion = ConvertShort(ReadBuff(CSVPOS_1HMOTION)),
                        .m_TwoHandMotion = ConvertShort(ReadBuff(CSVPOS_2HMOTION))
                    }

                    ' m_Dict.Add runs first, so a repeated item ID throws before m_Items.Add is
                    ' reached. The later row is then dropped entirely, and the first one stays in
                    ' both collections.
                    CsvItemFile.m_Dict.Add(ID, CsvItem)
                    CsvItemFile.m_Items.Add(CsvItem)

                End If

            Catch ex As System.Exception
            End Try
        Loop

        TFP.Close()
        TFP.Dispose()

        Return CsvItemFile
    End Function

    ''' <summary>
    ''' IIf evaluates both arguments and returns Object, which is converted to Integer on return.
    ''' For example, "42" gives 42, while "" or "abc" give 0.
    ''' </summary>
    Private Shared Function ConvertInteger(ByVal s As String) As Integer
        Return IIf(IsNumeric(s), s, 0)
    End Function

    ''' <summary>
    ''' Works like ConvertInteger but narrows to Short. A numeric value such as "40000" therefore
    ''' raises OverflowException, and Create's Catch turns that into a skipped row.
    ''' </summary>
    Private Shared Function ConvertShort(ByVal s As String) As Short
        Return IIf(IsNumeric(s), s, 0)
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown ID rather than throwing.
    ''' </summary>
    Public Function GetElement(ByVal ItemID As Integer) As CsvItem
        Dim Item As CsvItem = Nothing
        m_Dict.TryGetValue(ItemID, Item)
        Return Item
    End Function

    ''' <summary>
    ''' Builds a new CsvItemFile holding the items whose SpecID appears in SpecID and whose name
    ''' contains FilterText, a case-sensitive test skipped when FilterText is empty. Only m_Items is
    ''' filled, so GetElement on the result returns Nothing for every ID. The same CsvItem
    ''' references are added to the result rather than new objects.
    ''' </summary>
    Overridable Function Filter(ByVal SpecID() As String, ByVal FilterText As String) As CsvItemFile
        Dim ret As New CsvItemFile
        For Each Item In m_Items
            If SpecID.Contains(Item.m_SpecID) Then
                If FilterText.Length = 0 OrElse Item.m_Name.Contains(FilterText) Then
                    ret.m_Items.Add(Item)
                End If
            End If
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Collects every item's SpecID, sorts them, then removes duplicates so each SpecID appears
    ''' once.
    ''' </summary>
    Function GetSpecIDList() As String()
        Dim list As New Generic.List(Of String)
        For Each Item As CsvItem In Me.m_Items
            list.Add(Item.m_SpecID)
        Next
        list.Sort()
        Return list.Distinct.ToArray
    End Function

End Class
