' Builds the partner catalogue from a general item file and filters it for display. Create loads
' partner_info.csv and monsterpict.csv. It then copies qualifying items that have a sealed monster
' into the inherited item list and dictionary. It also separately wraps every item that has a
' monster picture in a PartnerItem, tagged with a display group chosen from its SpecID, name and
' comment. Filter answers searches from those PartnerItems, not from the inherited list. Group
' assignment depends on item order, because base names collected from "・ロア" items only match items
' that come later in ItemFile.
Namespace SubSystem
    Public Class PartnerManager : Inherits CsvItemFile

        ''' <summary>
        ''' Pairs an item with its monster picture and display group. ToString delegates to the
        ''' item, so lists show the item's own text.
        ''' </summary>
        Private Class PartnerItem


            Public m_Item As CsvItem
            Public m_Pict As CsvPict
            Public m_GroupName As String

            Public Overrides Function ToString() As String
                Return m_Item.ToString()
            End Function

        End Class

        ''' <summary>
        ''' Group names are stored in m_GroupName and matched by Filter against the caller's array,
        ''' so callers must pass these exact strings.
        ''' </summary>
        Public Const GROUP_NAME_NEKOMATA As String = "ネコマタ"
        Public Const GROUP_NAME_RIDE As String = "騎乗"
        Public Const GROUP_NAME_HEARTMATE As String = "ハートメイト"
        Public Const GROUP_NAME_NEKOHEART_MOMO As String = "ネコマタハート(桃)"
        Public Const GROUP_NAME_NEKOHEART_AI As String = "ネコマタハート(藍)"
        Public Const GROUP_NAME_NEKOHEART_MIDORI As String = "ネコマタハート(緑)"
        Public Const GROUP_NAME_NEKOHEART_YAMABUKI As String = "ネコマタハート(山吹)"
        Public Const GROUP_NAME_NEKOHEART_SUMIRE As String = "ネコマタハート(菫)"
        Public Const GROUP_NAME_NEKOHEART_AKANE As String = "ネコマタハート(茜)"
        Public Const GROUP_NAME_NEKOHEART_ANZU As String = "ネコマタハート(杏)"
        Public Const GROUP_NAME_NEKOHEART_SORA As String = "ネコマタハート(空)"
        Public Const GROUP_NAME_NEKOHEART_KURUMI As String = "ネコマタハート(胡桃)"
        Public Const GROUP_NAME_NEKOHEART_WAKANA As String = "ネコマタハート(若菜)"
        Public Const GROUP_NAME_NEKOHEART_SIRO As String = "ネコマタハート(白)"
        Public Const GROUP_NAME_NEKOHEART_KURO As String = "ネコマタハート(黒)"

        Public Const GROUP_NAME_SYUGOMA As String = "守護魔"
        Public Const GROUP_NAME_ALMA As String = "アルマ"
        Public Const GROUP_NAME_LORE As String = "ロア"


        Public Const GROUP_NAME_MITAMA As String = "御魂"
        Public Const GROUP_NAME_GOD As String = "神魔"
        Public Const GROUP_NAME_OTHER As String = "その他"

        ''' <summary>
        ''' 検出すべきSpecially
        ''' </summary>
        Public m_SpecID() As String = New String() {
            GROUP_NAME_NEKOMATA,
            GROUP_NAME_RIDE,
            GROUP_NAME_HEARTMATE,
            GROUP_NAME_NEKOHEART_MOMO,
            GROUP_NAME_NEKOHEART_AI,
            GROUP_NAME_NEKOHEART_MIDORI,
            GROUP_NAME_NEKOHEART_YAMABUKI,
            GROUP_NAME_NEKOHEART_SUMIRE,
            GROUP_NAME_NEKOHEART_AKANE,
            GROUP_NAME_NEKOHEART_ANZU,
            GROUP_NAME_NEKOHEART_SORA,
            GROUP_NAME_NEKOHEART_KURUMI,
            GROUP_NAME_NEKOHEART_WAKANA,
            GROUP_NAME_NEKOHEART_SIRO,
            GROUP_NAME_NEKOHEART_KURO,
            GROUP_NAME_SYUGOMA,
            GROUP_NAME_ALMA,
            GROUP_NAME_LORE,
            GROUP_NAME_MITAMA,
            GROUP_NAME_GOD,
            GROUP_NAME_OTHER
            }
        ''' <summary>
        ''' パートナーの一覧
        ''' </summary>
        Private m_PartnerItemList As New List(Of PartnerItem)

        Public m_PartnerInfoFile As CsvPartnerInfoFile
        ''' <summary>
        ''' Picture lookup keyed by sealed monster ID, used by Create and GetMonsterPict; it is set
        ''' only by Create.
        ''' </summary>
        Public m_MonsterPict As CsvPictFile

        ''' <summary>
        ''' Returns Nothing when either archive is missing.
        ''' </summary>
        Public Shared Function Create(ItemFile As CsvItemFile) As PartnerManager
            Dim manager As PartnerManager = Nothing

            ' Collects base names of "・ロア" items so that later unclassified items containing one
            ' of those names are grouped as Lore.
            Dim Glob As New List(Of String)
            Dim DataInfo() As Byte = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "partner_info.csv")
            Dim DataPict() As Byte = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "monsterpict.csv")
            If DataInfo IsNot Nothing AndAlso DataPict IsNot Nothing Then
                ' 表示用リストに保持させるキャラの一覧作成
                manager = New PartnerManager
                manager.m_PartnerInfoFile = CsvPartnerInfoFile.Create(DataInfo)
                manager.m_MonsterPict = CsvPictFile.Create(DataPict)

                For Each Item In ItemFile.m_Items
                    If Item.m_SealedMonster <> 0 Then
                        ' The decimal text of the sealed monster ID is checked at its fifth and
                        ' sixth characters. For example, 10009712 has '9' then '7' and is
                        ' excluded. IDs with fewer than six digits would throw here.
                        Dim rank As String = Item.m_SealedMonster.ToString
                        If Not (rank(4) = "9"c AndAlso rank(5) >= "6"c AndAlso rank(5) <= "9"c) Then
                            If (Item.m_SpecID = "PARTNER" _
                                OrElse Item.m_SpecID = "RIDE_PARTNER" _
                                OrElse Item.m_SpecID = "USE") Then
                                ' m_Items and m_Dict are inherited; m_Dict.Add throws if the same
                                ' item ID appears twice.
                                manager.m_Items.Add(Item)
                                manager.m_Dict.Add(Item.m_ItemID, Item)
                            End If
                        End If
                    End If
                    ' This check is independent of the rank and SpecID checks above. Any item
                    ' whose sealed monster has a picture is wrapped, so the partner list can
                    ' contain items missing from m_Items.
                    If manager.m_MonsterPict.ContainsKey(Item.m_SealedMonster) Then
                        Dim pict As CsvPict = manager.m_MonsterPict.GetElement(Item.m_SealedMonster)


                        Dim pi As New PartnerItem
                        ' Items that no rule below matches stay in the Other group.
                        pi.m_GroupName = GROUP_NAME_OTHER
                        pi.m_Item = Item
                        pi.m_Pict = pict

                        Dim name As String = Item.m_Name
                        Dim comment As String = Item.m_Comment

                        If Item.m_SpecID = "RIDE_PARTNER" Then
                            pi.m_GroupName = GROUP_NAME_RIDE
                        ElseIf Item.m_SpecID = "USE" Then
                            ' A USE item whose name contains "ハート" but not "アルカナ" goes to the
                            ' heartmate group if its ID is below 20000000. Otherwise its colour
                            ' comes from the name. "胡桃" is tested before "桃" because it contains
                            ' that character. A name matching no colour stays Other.
                            If name.Contains("ハート") AndAlso Not name.Contains("アルカナ") Then
                                If Item.m_ItemID < 20000000 Then
                                    pi.m_GroupName = GROUP_NAME_HEARTMATE
                                Else
                                    If name.Contains("胡桃") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_KURUMI
                                    ElseIf name.Contains("桃") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_MOMO
                                    ElseIf name.Contains("藍") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_AI
                                    ElseIf name.Contains("緑") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_MIDORI
                                    ElseIf name.Contains("山吹") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_YAMABUKI
                                    ElseIf name.Contains("菫") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_SUMIRE
                                    ElseIf name.Contains("茜") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_AKANE
                                    ElseIf name.Contains("杏") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_ANZU
                                    ElseIf name.Contains("空") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_SORA
                                    ElseIf name.Contains("若菜") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_WAKANA
                                    ElseIf name.Contains("白") AndAlso Not name.Contains("ミナヅキ") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_SIRO
                                    ElseIf name.Contains("黒") Then
                                        pi.m_GroupName = GROUP_NAME_NEKOHEART_KURO
                                    End If
                                End If
                            ElseIf name.EndsWith("の大珠魂") Then
                                pi.m_GroupName = GROUP_NAME_MITAMA
                            ElseIf name.StartsWith("エコ用") OrElse name = "月光石" OrElse name.IndexOf("・アルマ") >= 0 Then

                                pi.m_GroupName = GROUP_NAME_ALMA
                            Else
                                pi.m_GroupName = GROUP_NAME_NEKOMATA
                            End If
                        Else

                            ' Any other SpecID is classified by these name and comment rules in
                            ' order, and the first match wins.
                            If name.Contains("・アルマ") Then
                                pi.m_GroupName = GROUP_NAME_ALMA
                            ElseIf name.Contains("ハート") Then
                                'ハートメイト
                                pi.m_GroupName = GROUP_NAME_HEARTMATE
                            ElseIf name.Contains(GROUP_NAME_NEKOMATA) Then
                                'ネコマタ
                                pi.m_GroupName = GROUP_NAME_NEKOMATA
                            ElseIf name.StartsWith("守護魔・") Then
                                '守護魔
                                pi.m_GroupName = GROUP_NAME_SYUGOMA
                            ElseIf name.EndsWith("・ロア") Then
                                pi.m_GroupName = GROUP_NAME_LORE
                                ' Remove drops the last three characters "・ロア". For example,
                                ' "X・ロア" stores "X".
                                Glob.Add(name.Remove(name.Length - 3))
                            ElseIf name = "紙芝居屋アイリス" OrElse name = "小悪魔少女・メフィスト" Then
                                pi.m_GroupName = GROUP_NAME_LORE
                            ElseIf name.StartsWith("御魂・") Then
                                pi.m_GroupName = GROUP_NAME_MITAMA
                            ElseIf name.EndsWith("・アルティ") OrElse name = "メルティ" Then
                                pi.m_GroupName = GROUP_NAME_MITAMA
                            ElseIf comment.Contains("神憑依効果") Then
                                pi.m_GroupName = GROUP_NAME_GOD
                            Else
                                ' This runs only when every earlier rule fails. If Glob is still
                                ' empty, the item stays Other.
                                For i As Integer = 0 To Glob.Count - 1
                                    If name.Contains(Glob(i)) Then
                                        pi.m_GroupName = GROUP_NAME_LORE
                                    End If
                                Next
                            End If
                        End If
                        ' Every item with a picture is kept, whatever its group.
                        manager.m_PartnerItemList.Add(pi)
                    End If
                Next


            End If

            Return manager
        End Function

        '+' モンスターアイコン(ID)を返す
        Public Function GetMonsterPict(PictID As Integer) As CsvPict
            ' Requires m_MonsterPict, which only Create sets.
            Return m_MonsterPict.GetElement(PictID)
        End Function

        ''' <summary>
        ''' SpecID is a set of group names; m_SpecID selects every group. An empty FilterText
        ''' matches every name, and otherwise a case-sensitive substring match is used. Only m_Items
        ''' of the returned file is filled; its m_Dict stays empty.
        ''' </summary>
        Public Overrides Function Filter(ByVal SpecID() As String, ByVal FilterText As String) As CsvItemFile
            Dim fi As New CsvItemFile

            For Each Item As PartnerItem In m_PartnerItemList
                If SpecID.Contains(Item.m_GroupName) Then
                    If FilterText.Length = 0 OrElse Item.m_Item.m_Name.Contains(FilterText) Then
                        fi.m_Items.Add(Item.m_Item)
                    End If
                End If
            Next

            Return fi
        End Function

    End Class
End Namespace
