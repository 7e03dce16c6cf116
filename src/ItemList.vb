' Holds the inventory items for one storage place and caps how many entries it may hold. It
' creates entries, merges stackable items into stacks of at most 999, and can check on copies
' whether an addition would fit. It also loads and saves item lists as delimited Shift-JIS text. A
' new entry's index is one above the highest index present, and never below the base. Its
' inventory index is one above the highest among items in the list's default position. Whether an
' item stacks comes from the global item manager's catalogue entry.
Imports EcoDresserver.Item

Public Class ItemList
    Inherits List(Of Item)

    Public m_Location As Integer
    ''' <summary>
    ''' Default storage position, given to entries made without an explicit position; only items in
    ''' this position count when GetMaxInventoryIx numbers new entries.
    ''' </summary>
    Public m_Pos As StoragePos
    ''' <summary>
    ''' Floor for generated indexes: GetMaxIndex starts from it, so with base 100 and an empty list
    ''' the first auto-indexed item gets 101.
    ''' </summary>
    Public m_IxBase As Integer

    ''' <summary>
    ''' Entry cap checked by the bulk AddItem, CheckAddItem and LoadFile; the single-item AddItem
    ''' overloads add without checking it.
    ''' </summary>
    Private m_MaxCount As Integer

    ''' <summary>
    ''' Leaves the cap at zero, so the bulk add and LoadFile create no new entries on such a list.
    ''' </summary>
    Sub New()
    End Sub

    Sub New(loc As Integer, pos As StoragePos, IxBase As Integer, MaxCount As Integer)
        m_Location = loc
        m_Pos = pos
        m_IxBase = IxBase
        m_MaxCount = MaxCount
    End Sub

    ''' <summary>
    ''' The index is Count + 1, so adding to a list of three items gives index 4.
    ''' </summary>
    Function AddItem(ItemID As Integer, Atrib As Integer) As Item
        Return AddItem(Count + 1, ItemID, m_Pos, Atrib)
    End Function

    Function AddItem(Pos As Item.StoragePos, ItemID As Integer, Atrib As Integer) As Item
        Return AddItem(Count + 1, ItemID, Pos, Atrib)
    End Function

    Function AddItem(Index As Integer, ItemID As Integer, Atrib As Integer) As Item
        Return AddItem(Index, ItemID, m_Pos, Atrib)
    End Function

    ''' <summary>
    ''' The inventory index is left at 0 and the count at 1; ResetInventoryIx can number the entry
    ''' later.
    ''' </summary>
    Function AddItem(Index As Integer, ItemID As Integer, Pos As StoragePos, Atrib As Integer) As Item
        Dim NewItemInfo As New Item With {.m_Index = Index, .m_ItemID = ItemID, .m_Atrib = Atrib, _
                                        .m_InventoryIx = 0, .m_StoragePos = Pos, .m_Count = 1}
        Add(NewItemInfo)
        Return NewItemInfo
    End Function

    ''' <summary>
    ''' Index and inventory index come from the current maxima, so with indexes 5 and 9 present and
    ''' a base of 0 the new item gets index 10.
    ''' </summary>
    Function AddItem(ItemID As Integer) As Item
        Dim NewItemInfo As New Item With {.m_Index = GetMaxIndex() + 1, .m_ItemID = ItemID, .m_Atrib = 1, _
                                        .m_InventoryIx = GetMaxInventoryIx() + 1, .m_StoragePos = m_Pos, .m_Count = 1}
        Add(NewItemInfo)
        Return NewItemInfo
    End Function

    ''' <summary>
    ''' Stores a clone of e, renumbered and moved to the default position, so the caller's item is
    ''' not placed in the list.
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
        ' On return, change holds existing stacks that grew and add holds the new entries.
        ' e.m_Count is lowered by what was placed, so any remainder shows what did not fit. For
        ' example, with one stack of 990 and 25 to add, 9 go to that stack and a new entry of 16
        ' is made if there is room.
        Dim change_l As List(Of Item) = New List(Of Item)
        Dim add_l As List(Of Item) = New List(Of Item)
        Dim ix As Integer
        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(e.m_ItemID)

        ' A non-stackable item becomes one entry whatever its count; if the list is full, e and
        ' both arrays stay empty of changes.
        If Not itemInf.m_Stackable Then
            If Count < m_MaxCount Then
                add_l.Add(AddItemInternal(e))
                e.m_Count = 0
            End If

        Else
            '   まずは既存の分を増やす(最大999個)
            For ix = 0 To Count - 1
                ' Every partial stack with the same ID is topped up, in list order, before any new
                ' entry is made.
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
                ' The remainder is split into new entries of up to 999 until nothing is left or
                ' the cap is hit; 2100 gives 999, 999 and 102.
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
        ' The body position set here does not last, because AddItemInternal moves each stored
        ' entry to the list's default position.
        Dim e As Item = New Item With {.m_Index = 0, .m_ItemID = itemID, .m_Atrib = 1, .m_InventoryIx = 0, .m_StoragePos = StoragePos.SP_Body, .m_Count = Count}
        AddItem(e, change, [add])
    End Sub

    '   ｱｲﾃﾑ空き容量を計算する
    Function CheckAddItem(itemID As Integer, Count As Short) As Boolean
        ' Runs the same merge on clones so the real list is untouched. Unlike the bulk add, the
        ' split loop has no cap, so overflow is counted. With a cap of 10, nine entries and no
        ' partial stack, 1500 of a stackable item adds two entries; 11 exceeds 10, so the result
        ' is False.
        Dim [add] As Item = New Item With {.m_ItemID = itemID, .m_Count = Count}
        Dim item_l As ItemList = New ItemList(-1, StoragePos.SP_Container, 0, m_MaxCount)

        ' 一旦コピーしてしまう
        For Each e In Me
            item_l.Add(CType(e.Clone(), Item))
        Next

        ' カタログアイテムの取得
        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(itemID)

        ' スタック不可なら既存のアイテムは弄る必要がない
        If Not itemInf.m_Stackable Then
            ' A non-stackable item always takes exactly one more entry.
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

        Return (item_l.Count <= m_MaxCount)
    End Function

    '   最大インデックスを取得
    Private Function GetMaxIndex() As Integer
        ' Starting from the base keeps generated indexes above it even when every stored index is
        ' lower.
        Dim maxix As Integer = m_IxBase
        Dim ix As Integer
        For ix = 0 To Count - 1
            If Me(ix).m_Index > maxix Then maxix = Me(ix).m_Index
        Next
        Return maxix
    End Function

    '   最大インベントリインデックスを取得
    Private Function GetMaxInventoryIx() As Integer
        ' Only items in the default position are scanned, so each position keeps its own numbering
        ' starting at 1.
        Dim maxix As Integer = 0
        For ix = 0 To Count - 1
            If (Me(ix).m_StoragePos = m_Pos) AndAlso (Me(ix).m_InventoryIx > maxix) Then maxix = Me(ix).m_InventoryIx
        Next
        Return maxix
    End Function

    '   同じインデックスを持つItemInfoを取得する
    Function FindByIndex(Index As Integer) As Item
        ' Returns the first match in list order, or Nothing when no item has that index.
        For ix = 0 To Count - 1
            If Me(ix).m_Index = Index Then Return Me(ix)
        Next ix
        Return Nothing
    End Function

    '   指定された場所のﾘｽﾄのインベントリインデックスを再計算する
    Public Sub ResetInventoryIx(p As StoragePos)
        ' Renumbers the items in p as 1, 2, 3… in list order, closing gaps; items in other
        ' positions keep their numbers.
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
        Dim sr As Microsoft.VisualBasic.FileIO.TextFieldParser = Nothing
        Try
            ' Fields may be separated by commas or tabs.
            sr = New Microsoft.VisualBasic.FileIO.TextFieldParser(Filename, System.Text.Encoding.GetEncoding("SJIS"))
            sr.TextFieldType = FileIO.FieldType.Delimited
            sr.Delimiters = {",", vbTab}
            While Not sr.EndOfData
                Dim s = sr.ReadFields()
                Dim itemid As Integer
                ' Only lines whose first field is eight characters long and parses as an integer
                ' are read; once the list reaches its cap, the remaining lines are skipped.
                If s(0).Length = 8 And Count < m_MaxCount AndAlso Int32.TryParse(s(0), itemid) Then  '   IDは8桁表記
                    Dim aIt = AddItem(itemid)
                    Dim itemCount As Integer = 1
                    If s.Length > 1 AndAlso IsNumeric(s(1)) Then
                        Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(itemid)
                        ' The second field sets the count only for stackable items and is clamped
                        ' to 999, so a count of 1500 loads as 999; non-stackable items stay at 1.
                        If itemInf.m_Stackable Then
                            itemCount = CInt(s(1))
                            If itemCount > 999 Then itemCount = 999
                        End If
                    End If
                    aIt.m_Count = CShort(itemCount)
                End If
            End While

        Catch ex As Exception
            ' Errors are shown in a message box, and items read before the failure stay in the
            ' list.
            MessageBox.Show(ex.Message)
        Finally
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
        End Try
    End Sub

    '   ファイルに保存する
    '   フォーマットはADPR⇒Inventoryフォーマットと同じ
    Public Function SaveFile(Filename As String, BodyOnly As Boolean) As Boolean
        Dim sb As New Text.StringBuilder(1024)
        Try
            For Each e In Me
                If Not BodyOnly OrElse (e.m_StoragePos = StoragePos.SP_Body) Then
                    ' The ID is zero-padded to eight digits, which LoadFile requires. ID, count
                    ' and catalogue name are written tab-separated.
                    sb.Append(e.m_ItemID.ToString().PadLeft(8, "0"c))
                    sb.Append(vbTab)    '   欧米の場合はカンマ
                    sb.Append(e.m_Count.ToString())
                    sb.Append(vbTab)    '   欧米の場合はカンマ
                    Dim itemInf As CsvItem = EcoDresserverGlobal.theApp.m_ItemManager.GetElement(e.m_ItemID)
                    sb.Append(itemInf.m_Name)
                    sb.AppendLine()
                End If
            Next
            ' The file is overwritten rather than appended, using the same Shift-JIS encoding
            ' LoadFile reads.
            My.Computer.FileSystem.WriteAllText(Filename, sb.ToString(), False, System.Text.Encoding.GetEncoding("SJIS"))
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function
End Class
