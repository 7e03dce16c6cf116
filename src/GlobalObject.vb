#Region " Character "

''' <summary>
''' Characterの基底クラス
''' </summary>
Public MustInherit Class CharacterBase

    ''' <summary>
    ''' インスタンスUID
    ''' ゲーム内一意
    ''' </summary>
    <Xml.Serialization.XmlIgnore()> Public m_InstanceId As Integer

    '------------------------------------------------------------------------------------------------------------------------
    'キャラクターデータ
    '------------------------------------------------------------------------------------------------------------------------
#Region " キャラクターカスタマイズデータ "
    ''' <summary>キャラクターID</summary>
    Public chara_id As Integer

    ''' <summary>名前</summary>
    Public chara_name As String

    ''' <summary>種族</summary>
    Public race As Byte
    ''' <summary>フォーム指定など</summary>
    Public form As Byte
    ''' <summary>性別</summary>
    Public sex As Byte
    ''' <summary>髪の形</summary>
    Public hair As Short
    ''' <summary>髪の色</summary>
    Public haircolor As Byte
    ''' <summary>ボト替え装備</summary>
    Public wig As Short
    ''' <summary>不明データ(CBに誤送信？)</summary>
    Public unknown2 As Byte
    ''' <summary>顔</summary>
    Public face As Short
    ''' <summary>Lv?</summary>
    Public base_lv As Byte
    ''' <summary>転生が済んでいるか</summary>
    Public ex As Byte
    ''' <summary>翼の表示(0:無し 1:表示)</summary>
    Public wing As Byte
    ''' <summary>翼の色</summary>
    Public wingcolor As Byte
#End Region

    ''' <summary>(CUR)HP,MP,SP</summary>
    Public m_HPMPSP(2) As Integer
    ''' <summary>(MAX)HP,MP,SP</summary>
    Public m_MaxHPMPSP(2) As Integer

    ''' <summary>PCが居るマップ</summary>
    Public m_MapID As Integer

    ''' <summary>座標</summary>
    Public m_GridPos As Point
    ''' <summary>向き(0:上...)</summary>
    Public m_Dir As Byte

    ''' <summary>見た目(ID+0x40000)</summary>
    <Xml.Serialization.XmlIgnore()> Public m_EquipLooks(13) As Integer


    ''' <summary>
    ''' Sets HP, MP and SP to 2000, 1000 and 1000, for both current and maximum values. It replaces
    ''' the declared arrays with new three-element arrays and then zeroes all 14 look slots, so
    ''' every packet writer reads defined values before any equipment is applied.
    ''' </summary>
    Public Sub New()
        Me.m_HPMPSP = New Integer() {2000, 1000, 1000}
        Me.m_MaxHPMPSP = New Integer() {2000, 1000, 1000}

        Call Me.ClearEquipLooks()
    End Sub

    ''' <summary>
    ''' 見た目用装備データ(ID+0x40000)をクリアーする
    ''' </summary>
    Public Sub ClearEquipLooks()
        ' Covers indices 0 to 13, which is the whole m_EquipLooks array. SetMetamorphose relies on
        ' this to blank every slot before it places the partner id in slot 0.
        For i As Integer = 0 To 13
            Me.m_EquipLooks(i) = 0
        Next
    End Sub
    ''' <summary>
    ''' r021c : HP, MP, SPの変化をお知らせ
    ''' </summary>
    Public Sub Write_r021c(ByVal pw As PacketWriter)
        ' 540 is 0x21C, the number in the method name. The packet carries the instance id, then
        ' the current HP/MP/SP array, then a trailing 30. Update m_HPMPSP before calling so the
        ' values sent are current.
        pw.Init(540)
        pw.Write(Me.m_InstanceId)
        pw.WAQ(Me.m_HPMPSP)
        pw.Write(30)
    End Sub

    ''' <summary>
    ''' r0221 : 最大HP, 最大MP, 最大SPの変化をお知らせ
    ''' </summary>
    Public Sub Write_r0221(ByVal pw As PacketWriter)
        ' 545 is 0x221. The layout is the same as Write_r021c but uses the maximum values from
        ' m_MaxHPMPSP.
        pw.Init(545)
        pw.Write(Me.m_InstanceId)
        pw.WAQ(Me.m_MaxHPMPSP)
        pw.Write(30)
    End Sub

    ''' <summary>
    ''' r157c : 不明 Character Param?
    ''' </summary>
    Public Sub Write_r157C(ByVal pw As PacketWriter)
        ' 5500 is 0x157C. The instance id is followed by twelve zero values and no character data.
        pw.Init(5500)
        pw.Write(Me.m_InstanceId)
        For i As Integer = 0 To 12 - 1
            pw.Write(0)
        Next
    End Sub

    ''' <summary>
    ''' 121c
    ''' </summary>
    Public Sub Write_r121c(ByVal pw As PacketWriter _
                   , ByVal Mortion As Short _
                   , ByVal LoopFlag As Byte)
        ' Mortion and LoopFlag are written unchanged after the instance id. A zero byte and a zero
        ' value close the packet.
        pw.Init(&H121C)
        pw.Write(Me.m_InstanceId)
        pw.WriteShort(Mortion)
        pw.WriteByte(LoopFlag)
        pw.WriteByte(0)
        pw.Write(0)
    End Sub

    ''' <summary>
    ''' 0fa6
    ''' </summary>
    Public Sub Write_r0fa6(ByVal pw As PacketWriter)
        ' Only the instance id and one constant byte are sent, so this always reports the first of
        ' the two postures listed below.
        pw.Init(&HFA6)
        pw.Write(Me.m_InstanceId)
        '<LK>座って見上げる/座って見下ろす
        '0:見上げる
        '1:見下ろす
        pw.WriteByte(&H0)
    End Sub

    ''' <summary>
    ''' ピクセル単位の座標からマス型の座標+方向を取得
    ''' </summary>
    Public Sub SetGridLocation(ByVal p As Point, ByVal d As Short)
        Dim m As SubSystem.Map

        ' m_MapID must already name a map known to the map manager, because that map converts the
        ' pixel point into grid cells.
        m = theApp.m_MapManager.GetElement(Me.m_MapID)
        Me.m_GridPos = m.ToGridLocation(p)
        ' Turns an angle in degrees into one of eight directions, 0 to 7, each covering 45 degrees
        ' centred on a multiple of 45; adding 22 shifts the sector edges. d = 0 gives 22 \ 45 = 0,
        ' d = 23 gives 1, d = 337 gives 359 \ 45 = 7, and d = 338 wraps to 360 Mod 360 = 0. Inputs
        ' below -67 give a negative quotient, which CByte rejects with an OverflowException.
        Me.m_Dir = CByte(((d + 22) Mod 360) \ 45)
    End Sub

    ''' <summary>
    ''' GridPos
    ''' </summary>
    Public Sub WriteGridPos(ByVal pw As PacketWriter)
        ' Each coordinate is sent as one byte, so grid positions must stay within 0–255 or CByte
        ' throws an OverflowException.
        pw.WB(CByte(Me.m_GridPos.X))
        pw.WB(CByte(Me.m_GridPos.Y))
    End Sub

End Class

''' <summary>
''' Player character built on CharacterBase. Fields without XmlIgnore (ids, name, appearance,
''' levels, Equip, map, position and HP arrays) are what XML serialization writes. The instance id,
''' derived looks, movement state, ride state and the inventory are rebuilt at runtime, mainly by
''' StartChar.
''' </summary>
<System.Serializable()> _
Public Class Character
    Inherits CharacterBase

    ''' <summary>(実装されていない)人間(0),ドラム族(32)...</summary>
    Public job As Byte
    ''' <summary>通常Lv</summary>
    Public lv_base As Byte
    ''' <summary>転生前職業Lv</summary>
    Public lv_job1 As Byte
    ''' <summary>クエストLv?</summary>
    Public quest As Short
    ''' <summary>転生後職業Lv(戦士系上位)</summary>
    Public lv_job2x As Byte
    ''' <summary>転生後職業Lv(騎士系上位)</summary>
    Public lv_job2t As Byte
    ''' <summary>転生後職業Lv(特殊枠)</summary>
    Public lv_job3 As Byte

    ''' <summary>移動速度</summary>
    <Xml.Serialization.XmlIgnore()> Public m_MoveSpeed As Short
    ''' <summary>(False)移動中(True)立ち止まっている</summary>
    <Xml.Serialization.XmlIgnore()> Public m_IsStand As Boolean
    ''' <summary>(False)通常(True)ペットに憑依中</summary>
    <Xml.Serialization.XmlIgnore()> Public m_IsMetamorphose As Boolean


    ''' <summary>装備</summary>
    Public Equip(13) As Integer
    ''' <summary>騎乗中のペット</summary>
    <Xml.Serialization.XmlIgnore()> Public m_RidePartner As Integer
    ''' <summary>騎乗中モーション</summary>
    <Xml.Serialization.XmlIgnore()> Public m_RidePartnerMotion As Short

#Region " 荷物 "
    ''' <summary>荷物保存ファイル名</summary>
    <Xml.Serialization.XmlIgnore()> Public m_InventoryFilename As String
    ''' <summary>荷物</summary>
    <Xml.Serialization.XmlIgnore()> Public m_Items As ItemList
#End Region


    ''' <summary>
    ''' Zeroes every appearance and level field and all 14 Equip slots, and sets the name to an
    ''' empty string so later string building never sees Nothing.
    ''' </summary>
    Public Sub New()
        Dim i As Integer

        Me.chara_name = ""
        Me.race = 0 : Me.form = 0 : Me.sex = 0
        Me.hair = 0 : Me.haircolor = 0
        Me.wig = 0
        Me.unknown2 = 0
        Me.face = 0
        Me.base_lv = 0 : Me.ex = 0
        Me.wing = 0 : Me.wingcolor = 0

        Me.job = 0
        Me.lv_base = 0
        Me.lv_job1 = 0
        Me.quest = 0
        Me.lv_job2x = 0
        Me.lv_job2t = 0
        Me.lv_job3 = 0

        For i = 0 To 13
            Me.Equip(i) = 0
        Next

        Me.m_RidePartner = 0
        Me.m_RidePartnerMotion = 0

        ' m_Items is XmlIgnore, so its contents come at runtime from StartChar, either from the
        ' inventory file or from the starter set.
        Me.m_Items = New ItemList(-1, Item.StoragePos.SP_Body, 1, 100)
    End Sub

    ''' <summary>
    ''' 指定されたPCIDのキャラを初期化
    ''' </summary>
    Public Sub New(ByVal CharID As Integer)
        ' Runs the parameterless constructor first, so all defaults are in place before the id is
        ' stored. The argument goes into m_InstanceId, not chara_id; chara_id stays 0 until
        ' StartChar assigns one.
        Me.New()

        Me.m_InstanceId = CharID
    End Sub

    ''' <summary>
    ''' キャラの外観をコピー
    ''' </summary>
    Public Sub CopyLooks(ByVal c As Character)
        ' Copies the name, the appearance fields and the Equip ids, but not m_EquipLooks, job or
        ' levels. Call EquipToLooks afterwards so the visible looks match the copied equipment.
        Me.chara_name = c.chara_name
        Me.race = c.race : Me.form = c.form : Me.sex = c.sex
        Me.hair = c.hair : Me.haircolor = c.haircolor
        Me.wig = c.wig
        Me.unknown2 = c.unknown2
        Me.face = c.face
        Me.base_lv = c.base_lv : Me.ex = c.ex
        Me.wing = c.wing : Me.wingcolor = c.wingcolor

        For i As Integer = 0 To 13
            Me.Equip(i) = c.Equip(i)
        Next
    End Sub

    ''' <summary>
    ''' DRESSER形式ファイルからインポートする
    ''' </summary>
    Public Function ImportDresserFile(ByVal sr As System.IO.TextReader) As Integer
        Dim line As String
        Dim tmp As String
        Dim ary() As String
        Dim item As CsvItem
        Dim xp As CsvItem.EQ_POS

        While True
            ' ReadLine returns Nothing at end of input, and Trim turns that into an empty string.
            ' The loop therefore ends at end of stream or at the first blank line. Lines matching
            ' no tag, such as the root element and Mode, are skipped.
            line = Trim(sr.ReadLine())
            If String.IsNullOrEmpty(line) Then Exit While
            If line.StartsWith("<Name>") AndAlso line.EndsWith("</Name>") Then
                ' 13 is the length of "<Name>" (6) plus "</Name>" (7). For example,
                ' "<Name>Abc</Name>" has length 16, so Substring(6, 3) yields "Abc".
                Me.chara_name = line.Substring(6, line.Length - 13)

            ElseIf line.StartsWith("<FundamentalV2>") AndAlso line.EndsWith("</FundamentalV2>") Then
                ' 31 is the opening tag (15) plus the closing tag (16). The text between must hold
                ' at least 11 comma-separated numbers; fewer raise IndexOutOfRangeException, and
                ' non-numeric text makes the conversions throw. form and unknown2 are not read
                ' from this format.
                tmp = line.Substring(15, line.Length - 31)
                ary = tmp.Split(","C)
                Me.race = CByte(ary(0))
                Me.sex = CByte(ary(1))
                Me.face = CShort(ary(2))
                Me.hair = CShort(ary(3))
                Me.haircolor = CByte(ary(4))
                Me.wig = CShort(ary(5))
                '6, 7は不明
                Me.ex = CByte(ary(8))
                Me.wing = CByte(ary(9))
                Me.wingcolor = CByte(ary(10))

            ElseIf line.StartsWith("<Item>") AndAlso line.EndsWith("</Item>") Then
                ' Strips the 6-character opening tag and the 7-character closing tag, leaving the
                ' item id. The import never clears Equip, so slots absent from the file keep their
                ' current value. A later item for the same slot overwrites an earlier one, and
                ' unknown ids are ignored.
                line = line.Substring(6, line.Length - 13)
                'idの重複はないものとする
                item = theApp.m_EcoItem7File.GetElement(CInt(line))
                If item IsNot Nothing Then
                    xp = item.GetEquipPos()
                    If xp <> CsvItem.EQ_POS.EQ_UNKNOWN Then
                        ' The slot enum value is used directly as the Equip index, so every EQ_POS
                        ' value except EQ_UNKNOWN must fall within 0–13.
                        Me.Equip(xp) = item.m_ItemID
                    End If
                End If
            End If
        End While

    End Function

    ''' <summary>
    ''' DRESSER形式の文字列にエクスポートする
    ''' </summary>
    Public Function ExportDresserFile() As String
        ' Produces the layout ImportDresserFile reads. It writes a root element, Name, an 11-field
        ' FundamentalV2 line with fields 6 and 7 written as 0, a Mode of 0, and one Item line per
        ' nonzero Equip slot.
        Dim sb As New System.Text.StringBuilder(1024)
        Dim i As Integer

        sb.AppendLine("<EcoDresserExp>")
        sb.AppendFormat("  <Name>{0}</Name>", Me.chara_name) : sb.AppendLine()
        sb.Append("  <FundamentalV2>")
        sb.Append(Me.race) : sb.Append(",")
        sb.Append(Me.sex) : sb.Append(",")
        sb.Append(Me.face) : sb.Append(",")
        sb.Append(Me.hair) : sb.Append(",")
        sb.Append(Me.haircolor) : sb.Append(",")
        sb.Append(Me.wig) : sb.Append(",")
        sb.Append(0) : sb.Append(",")
        sb.Append(0) : sb.Append(",")
        sb.Append(Me.ex) : sb.Append(",")
        sb.Append(Me.wing) : sb.Append(",")
        sb.Append(Me.wingcolor)
        sb.AppendLine("  </FundamentalV2>")
        sb.AppendFormat("  <Mode>{0}</Mode>", 0) : sb.AppendLine()

        ' Empty slots are omitted, so importing this output leaves the importing character's
        ' matching slots unchanged rather than cleared.
        For i = 0 To 13
            If Me.Equip(i) <> 0 Then
                sb.AppendFormat("  <Item>{0}</Item>", Me.Equip(i))
                sb.AppendLine()
            End If
        Next

        sb.AppendLine("</EcoDresserExp>")

        ExportDresserFile = sb.ToString()
    End Function

    ''' <summary>
    ''' 装備をm_EquipLooksに反映させる
    ''' </summary>
    Public Sub EquipToLooks()
        Dim item As CsvItem

        ' For each of the 14 slots, a nonzero Equip id is looked up in the item table and its
        ' picture id becomes the look; an empty slot gives 0. If the id is not found, the slot
        ' keeps its previous look.
        For i As Integer = 0 To 13
            If Me.Equip(i) <> 0 Then
                item = theApp.m_EcoItem7File.GetElement(Me.Equip(i))
                If item IsNot Nothing Then
                    Me.m_EquipLooks(i) = item.m_PictID
                End If
            Else
                Me.m_EquipLooks(i) = 0
            End If
        Next
    End Sub

    ''' <summary>
    ''' 開始座標に状況を戻す
    ''' </summary>
    Public Sub StartChar(ByVal acc As Account, ByVal InstanceId As Integer)
        Dim i As Integer
        Dim pos As Item.StoragePos
        Dim path As String

        ' Call order matters here. The item list is cleared before the equipped items are added,
        ' and looks are derived from Equip before the inventory is loaded.
        Me.m_InstanceId = InstanceId

        Me.m_IsStand = True

        ' A stored character keeps its chara_id. Only a character whose id is 0 gets a fresh one
        ' from the application.
        If Me.chara_id = 0 Then
            Me.chara_id = theApp.GetNewUniqueCharID()
        End If

        ' The map is defaulted only when it is unset, but the grid position and direction below
        ' are reset every time, whichever map is kept.
        If Me.m_MapID = 0 Then
            Me.m_MapID = 10023000
        End If
        Me.m_GridPos.X = 127 : Me.m_GridPos.Y = 142 : Me.m_Dir = 0

        Me.m_Items.Clear()

        '見た目用
        Call Me.EquipToLooks()
        '装備キャラリストに載せるため装備情報を移動
        For i = 0 To 13
            ' Each equipped item is also added to m_Items at the storage position matching its
            ' slot, after casting the slot index to CsvItem.EQ_POS.
            If Me.Equip(i) <> 0 Then
                pos = Item.GetStoragePos(CType(i, CsvItem.EQ_POS))
                Me.m_Items.AddItem(pos, Me.Equip(i), 1)
            End If
        Next

        '預かり所から持ち物を読み込む
        Me.m_InventoryFilename = acc.Name & "_" & Me.chara_name & ".txt"
        ' The file name joins the account name and the character name; account "acc" with
        ' character "Bob" gives "acc_Bob.txt" in the Inventory subfolder. Renaming either one
        ' changes which file is loaded. GetSubFolder creates the folder if needed.
        path = IO.Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Inventory), Me.m_InventoryFilename)
        If IO.File.Exists(path) Then
            Me.m_Items.LoadFile(path)
        Else
            '新規キャラ用初期アイテム
            Me.m_Items.AddItem(10022700, 1) '見習い兵士の制服
            Me.m_Items.AddItem(10022701, 1) '見習い兵士の盾
            Me.m_Items.AddItem(20050064, 1) '魔力の器
            Me.m_Items.AddItem(30004300, 1) 'ポーション(中)
            ' AddItem returns the added Item, which lets the count of this last starter item be
            ' raised to 3 after it was added with 1.
            Dim w As Item = Me.m_Items.AddItem(31100300, 1) '太陽の贈り物
            w.m_Count = 3
        End If

        ' Runs after both the equipped items and the loaded or starter items are in the list, so
        ' the reset covers the complete body storage.
        Call Me.m_Items.ResetInventoryIx(Item.StoragePos.SP_Body)

    End Sub

    ''' <summary>
    ''' Writes the appearance block as a fixed sequence of byte and short fields.
    ''' WriteFundamentalMetamorphose must keep the same field order and widths, because Write_r020d
    ''' places either block at the same position.
    ''' </summary>
    Private Sub WriteFundamental(ByVal pw As PacketWriter)
        pw.WriteByte(Me.race)
        pw.WriteByte(Me.form) '総合フォーム指定 ただしコンバート時には別処理が入る
        pw.WriteByte(Me.sex)
        pw.WriteShort(Me.hair)
        pw.WriteByte(Me.haircolor)
        pw.WriteShort(Me.wig)
        pw.WriteByte(Me.unknown2) '武器種別(%15),コンバート(>>4)
        pw.WriteShort(Me.face)
        pw.WriteByte(Me.base_lv) 'ポップアップ情報時にダブルチェックが入る
        pw.WriteByte(Me.ex)
        pw.WriteByte(Me.wing)
        pw.WriteByte(Me.wingcolor)
    End Sub

    Private Sub WriteFundamentalMetamorphose(ByVal pw As PacketWriter)
        ' Mirrors WriteFundamental field by field with the same widths. Most fields are filled
        ' with all-ones values; the form and the base level are 0.
        pw.WriteByte(&HFF)
        pw.WriteByte(0) ' 0:人型
        pw.WriteByte(&HFF)                   'sex
        pw.WriteShort(&HFFFFS)               'hair
        pw.WriteByte(&HFF)                   'hair color
        pw.WriteShort(&HFFFFS)               'wig
        pw.WriteByte(&HFF)
        pw.WriteShort(&HFFFFS)               'face
        pw.WriteByte(0)                      'base lv
        pw.WriteByte(&HFF)                   'ex
        pw.WriteByte(&HFF)                   'wing
        pw.WriteByte(&HFF)                   'wing color
    End Sub


    ''' <summary>入室者ありを知らせる</summary>
    Public Sub Write_r01FF(ByVal pw As PacketWriter)
        ' 511 is 0x1FF. Ids, name, appearance, map and position come first. HP, MP and SP are then
        ' sent as maximum/current pairs, unlike the separate arrays in Write_r021c, followed by
        ' fixed blocks and the current looks.
        pw.Init(511)

        pw.Write(Me.m_InstanceId)
        pw.Write(Me.chara_id)

        pw.Write(1) '不明
        pw.WriteHex("00")
        pw.WriteTZSTR(Me.chara_name)
        WriteFundamental(pw)
        '人間/BASE_LV 0/EX 転生 0/武器 5
        pw.WD(Me.m_MapID) 'Map_Length(4)
        pw.WB(Me.m_GridPos.X).WB(Me.m_GridPos.Y).WB(Me.m_Dir) 'この座標まで歩きます

        pw.Write(Me.m_MaxHPMPSP(0))
        pw.Write(Me.m_HPMPSP(0))
        pw.Write(Me.m_MaxHPMPSP(1))
        pw.Write(Me.m_HPMPSP(1))
        pw.Write(Me.m_MaxHPMPSP(2))
        pw.Write(Me.m_HPMPSP(2))
        pw.Write(30) '経験値情報 30:基本ステータス?

        pw.Write(0) '不明
        'BASIC
        pw.WriteHex("00 09 08  00 44 00 03 00 0a 00 03") '標準デフォルト
        pw.WriteHex("00 38 00 03 00 01 00 01  14 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 ff ff ff ff ff  00 00 00 00 00 33 21 79")
        pw.WriteHex("00 00 00 00 00 00 00 00  00") '標準デフォルト

        ' Sends m_EquipLooks as it stands, so EquipToLooks or SetMetamorphose must have run for
        ' the looks to match the character's state.
        pw.WAD(Me.m_EquipLooks)
        'Bukijoho 武器の種別,盾の種別
        pw.WAW(New Short() {0, 0, 0})
        pw.WAW(New Short() {0, 0, 0}) '18
        pw.WAW(New Short() {0, 0, 0}) '24

        pw.WriteHex("00 00 00 00 00") '注: コンバート時の装備武器は削除されて渡される
        'Equipparam 0x11
        pw.WriteHex("00 00 00 01 00 00 00 00 00 00 00 02  00 00 00 00")
        pw.WriteHex("00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 01")
        pw.WriteHex("00 00 00 01 00 ")
        pw.WriteHex("00 00 00 00 00  00 00 00 00 ")
        pw.WriteHex("04 00 00 00  00 00 00 00 00")
        pw.WriteHex("00 00 00 00  00 00 00 00 ")
    End Sub

    ''' <summary>
    ''' ペットに憑依
    ''' </summary>
    Public Sub SetMetamorphose(ByVal PartnerID As Integer)
        ' A nonzero partner id replaces all looks with that id alone in slot 0; zero ends the
        ' state and rebuilds the looks from Equip. The m_IsMetamorphose value set here decides
        ' which appearance block Write_r020d sends.
        If PartnerID <> 0 Then
            Me.m_IsMetamorphose = True
            Me.ClearEquipLooks()
            Me.m_EquipLooks(0) = PartnerID
        Else
            Me.m_IsMetamorphose = False
            Me.EquipToLooks()
        End If
    End Sub

    ''' <summary>
    ''' これが聖域の領域に入った
    ''' </summary>
    Public Sub Write_r020d(ByVal pw As PacketWriter)
        '[R]員数もしくは座標が変わった/同じ方向にそのまま移動した
        pw.Init(525)

        ' 525 is 0x20D. The packet holds the instance id, chara_id and name, then either the
        ' normal or the metamorphose appearance block, then the looks and fixed blocks.
        pw.Write(Me.m_InstanceId)
        pw.Write(Me.chara_id)
        pw.WriteTZSTR(Me.chara_name)
        If Not Me.m_IsMetamorphose Then
            '通常
            WriteFundamental(pw)
        Else
            'メタモルフォーゼ
            WriteFundamentalMetamorphose(pw)
        End If
        pw.WAD(Me.m_EquipLooks)
        pw.WriteHex("03 0000 0000 0000") 'EQ_WEAPON/EQ_L_HAND
        pw.WriteHex("03 0000 0000 0000") 'EQ_HELMET/EQ_ARMOR/EQ_SHIELD
        pw.WriteHex("03 0000 0000 0000") 'EQ_SHOES/EQ_R_ACCESSORY/EQ_L_ACCESSORY/EQ_GARMENT


        '装備レベル
        pw.WriteHex("00000000 00")
        '満腹度
        pw.WriteHex("00 00 00 00")
        '結婚しているか(住民のみ)
        pw.WriteHex("00") '0:未婚  1:既婚

        'Player_Appendparam
        pw.WriteHex("01 00 01")
        '01*3 HP/MP/SP
        pw.WriteHex("00000000  01 00 01")
        '05*5 hit/avoid/def/magdef/critical
        '02*2 hitratio/avoidratio
        pw.WriteHex("01 00 01 00 00")
        '4+12 38
        '0000 03E8 0000 0000 0000 0000 0000 0000
        '0000 0000 0000 0000 0200 0000 0000 0000
        pw.WriteHex("00 00 03 e8 00 00 00 00  00 00 00 00 00 00 02 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 3e 00 00 00 1f")

        '03 PKHO
        pw.WriteHex("00 00 00 00 ff 00 00 00  00 00 00 00 00 03 8b 93")
        pw.WriteHex("00 03 00 00 00 00 00 00  00 00 00 00 00 00")

    End Sub

    ''' <summary>
    ''' パートナー戦を始める?
    ''' </summary>
    Public Sub Write_r0230(ByVal pw As PacketWriter)
        ' 560 is 0x230. The body is four constant values with no character data.
        pw.Init(560)
        pw.Write(425)
        pw.Write(460)
        pw.Write(1700)
        pw.Write(3730)
    End Sub

    ''' <summary>
    ''' r0223
    ''' </summary>
    Public Sub Write_r0223(ByVal pw As PacketWriter)
        ' Two groups follow, each a count byte of 7 and then seven zero shorts, matching the loop
        ' bounds 0 to 6.
        pw.Init(&H223)
        pw.WriteByte(7)
        For i As Integer = 0 To 6
            pw.WriteShort(0)
        Next
        pw.WriteByte(7)
        For j As Integer = 0 To 6
            pw.WriteShort(0)
        Next
    End Sub

    ''' <summary>
    ''' r0212
    ''' </summary>
    Public Sub Write_r0212(ByVal pw As PacketWriter)
        pw.Init(&H212)
        ' Three groups follow, each a count byte of 8 and then exactly eight constant shorts.
        pw.WriteByte(8)
        pw.WriteShort(8)
        pw.WriteShort(3)
        pw.WriteShort(3)
        pw.WriteShort(10)
        pw.WriteShort(4)
        pw.WriteShort(3)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteByte(8)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteShort(0)
        pw.WriteShort(1)
        pw.WriteShort(1)
        pw.WriteByte(8)
        pw.WriteShort(2)
        pw.WriteShort(1)
        pw.WriteShort(1)
        pw.WriteShort(2)
        pw.WriteShort(1)
        pw.WriteShort(1)
        pw.WriteShort(1)
        pw.WriteShort(1)
    End Sub

    ''' <summary>
    ''' r0217
    ''' </summary>
    Public Sub Write_r0217(ByVal pw As PacketWriter)
        pw.Init(&H217)
        ' A count byte of 19 is followed by exactly 19 constant shorts.
        pw.WriteByte(19)
        pw.WriteShort(410)
        pw.WriteShort(8)
        pw.WriteShort(8)
        pw.WriteShort(8)
        pw.WriteShort(24)
        pw.WriteShort(24)
        pw.WriteShort(24)
        pw.WriteShort(4)
        pw.WriteShort(12)
        pw.WriteShort(5)
        pw.WriteShort(3)
        pw.WriteShort(3)
        pw.WriteShort(3)
        pw.WriteShort(7)
        pw.WriteShort(7)
        pw.WriteShort(7)
        pw.WriteShort(12)
        pw.WriteShort(190)
        pw.WriteShort(187)
    End Sub

    ''' <summary>
    ''' r0226
    ''' </summary>
    Public Sub Write_r0226(ByVal pw As PacketWriter, ByVal JobClass As Integer)
        pw.Init(&H226)
        ' Only JobClass 1 selects the short all-zero body. Every other value, including 0, sends
        ' the long fixed block.
        If JobClass = 1 Then
            pw.WriteHex("00 00 00 00 00 00")
        Else
            pw.WriteHex("16 00 7d 00  7f 01 92 08 58 08 59 08")
            pw.WriteHex("5d 08 e8 08 e9 08 ea 08  eb 08 ec 08 ee 09 37 09")
            pw.WriteHex("38 09 39 09 3a 09 69 09  6a 09 6d 09 6e 0c 17 0c")
            pw.WriteHex("3b 16 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
            pw.WriteHex("00 00 00 00 00 00 00 00  16 00 00 00 00 00 00 00")
            pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 16")
            pw.WriteHex("0b 05 03 13 07 11 0f 15  17 1b 1e 0d 20 22 26 24")
            pw.WriteHex("2a 2d 2b 32 09 19 02 00")
        End If
    End Sub

    ''' <summary>
    ''' r0235
    ''' </summary>
    Public Sub Write_r0235(ByVal pw As PacketWriter)
        ' Sends constant values only; no field of the character is used.
        pw.Init(&H235)
        pw.WD(0)
        pw.WD(0)
        pw.WriteByte(1)
        pw.Write(0)
        pw.Write(0)
        pw.Write(0)
    End Sub

    ''' <summary>
    ''' r0236
    ''' </summary>
    Public Sub Write_r0236(ByVal pw As PacketWriter)
        pw.Init(&H236)
        pw.Write(Me.m_InstanceId)
        pw.Write(0)
    End Sub

    ''' <summary>
    ''' r023a
    ''' </summary>
    Public Sub Write_r023A(ByVal pw As PacketWriter)
        pw.Init(&H23A)
        pw.WB(1)
        pw.WB(1)
        pw.WB(1)
        pw.WB(1)
        pw.WB(1)
        pw.WB(1)
        pw.WB(0)
        pw.WW(0)
        pw.WW(5)
        pw.WW(0)
        pw.WW(0)
        pw.WW(0)
    End Sub

    ''' <summary>
    ''' r0244
    ''' </summary>
    Public Sub Write_r0244(ByVal pw As PacketWriter)
        pw.Init(&H244)
        pw.WD(0)
        pw.WD(0)
        pw.WW(0)
    End Sub

    ''' <summary>
    ''' r196e
    ''' </summary>
    Public Sub Write_r196E(ByVal pw As PacketWriter)
        pw.Init(&H196E)
        pw.WriteHex("00 04 00 00  00 18 00 00 00 00")
    End Sub

    ''' <summary>
    ''' r1bbc
    ''' </summary>
    Public Sub Write_r1bbc(ByVal pw As PacketWriter, ByVal Page As Integer)
        ' Page is written unchanged, followed by a count byte of 11 and eleven zero shorts from
        ' the loop bounds 0 to 10.
        pw.Init(&H1BBC)
        pw.Write(Page)
        pw.WriteByte(11)
        For i As Integer = 0 To 10
            pw.WriteShort(0)
        Next
    End Sub

    ''' <summary>
    ''' r1397
    ''' </summary>
    Public Sub Write_r1397(ByVal pw As PacketWriter)
        pw.Init(&H1397)
        pw.WriteHex("02 cb 01 00")
        pw.Write(Me.m_InstanceId)
        pw.WriteHex("01 00 00 01")
        pw.WriteHex("db d1 4c 01 00 00 00 00  00 00 00 00 01 00 00 00")
        pw.WriteHex("00 00 00 00 00 01 00 00  00 00 00 00 00 00 01 00")
        pw.WriteHex("00 00 08 01")
    End Sub

    ''' <summary>
    ''' r1ce8
    ''' </summary>
    Public Sub Write_r1ce8(ByVal pw As PacketWriter)
        pw.Init(&H1CE8)
        ' A count byte of 16 is followed by sixteen -1 values. Write_r1d06 uses the same pattern
        ' with a count of 3.
        pw.WriteByte(16)
        For i As Integer = 0 To 15
            pw.Write(-1)
        Next
    End Sub

    ''' <summary>
    ''' r1d06
    ''' </summary>
    Public Sub Write_r1d06(ByVal pw As PacketWriter)
        pw.Init(&H1D06)
        pw.WriteByte(3)
        For i As Integer = 0 To 2
            pw.Write(-1)
        Next
    End Sub

    ''' <summary>
    ''' r12c1
    ''' </summary>
    Public Sub Write_r12c1(ByVal pw As PacketWriter)
        pw.Init(&H12C1)
        pw.Write(Me.m_InstanceId)
        ' The same constant, 7255, is written twice as a Long after the instance id.
        pw.WriteLong(7255L)
        pw.WriteLong(7255L)
    End Sub

    ''' <summary>
    ''' r1239 : 移動速度
    ''' </summary>
    Public Sub Write_r1239(ByVal pw As PacketWriter)
        pw.Init(&H1239)
        pw.Write(Me.m_InstanceId)
        ' Sends m_MoveSpeed as a short, so assign the speed before writing this packet.
        pw.WriteShort(Me.m_MoveSpeed)
    End Sub

    ''' <summary>
    ''' Stores the ridden item's id and its one-hand motion for Write_r09e9. Passing Nothing clears
    ''' both to 0, which that packet sends as the not-riding case.
    ''' </summary>
    Public Sub SetRidePartner(ByVal ItemElm As CsvItem)
        If ItemElm IsNot Nothing Then
            Me.m_RidePartner = ItemElm.m_ItemID
            Me.m_RidePartnerMotion = ItemElm.m_OneHandMotion
        Else
            Me.m_RidePartner = 0
            Me.m_RidePartnerMotion = 0
        End If
    End Sub

    ''' <summary>
    ''' r09e9:ペットに騎乗する
    ''' </summary>
    Public Sub Write_r09e9(ByVal pw As PacketWriter)
        '武器/盾?
        pw.Init(2537)

        ' 2537 is 0x9E9. The current looks go first, then three groups, each headed by a byte of
        ' 3; the third group carries the ride motion.
        pw.Write(Me.m_InstanceId)
        pw.WAD(Me.m_EquipLooks) '#ff:クリア #0:そのまま

        pw.WriteByte(3) '武器
        pw.WriteShort(0) 'ICH?
        pw.WriteShort(0) 'DEY?
        pw.WriteShort(0)
        pw.WriteByte(3) '盾
        pw.WriteShort(5) 'ICH?
        pw.WriteShort(0)
        pw.WriteShort(6)
        pw.WriteByte(3) '頭
        'ペットの騎乗姿勢/なければ0
        pw.WriteShort(Me.m_RidePartnerMotion)
        ' Next comes the partner flag: 0 when m_RidePartner is 0, otherwise -1. IIf returns an
        ' Object, so CShort converts it before the partner id itself is written.
        pw.WriteShort(0)
        'PetEquipmentDefined  4x4(PC)/8x8(Equip)
        '0なら0x0000 なければ0xffff     その他0x0000
        pw.WriteShort(CShort(IIf(Me.m_RidePartner = 0, 0, -1)))
        'ペットのID0x40000ws
        pw.WD(Me.m_RidePartner)
        pw.WriteByte(0) '不明
        pw.WriteByte(0) '不明
    End Sub

    ''' <summary>
    ''' 指定されたIdxのアイテムの取得
    ''' </summary>
    Public Function GetIndexedItem(ByVal Index As Integer) As Item
        ' Scans the list in order and returns the first item whose m_Index equals Index, or
        ' Nothing if none matches, so callers must check for Nothing.
        For i As Integer = 0 To Me.m_Items.Count - 1
            If Me.m_Items(i).m_Index = Index Then
                Return Me.m_Items(i)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' r11fd:No.1 scrollの座標まで歩く
    ''' </summary>
    Public Sub Write_r11fd(ByVal pw As PacketWriter)
        '[R]クエストリストに関するもの?
        pw.Init(&H11FD)
        ' Sends the current map and grid position, each coordinate as one byte. As in
        ' WriteGridPos, X or Y above 255 makes CByte throw.
        pw.WD(Me.m_MapID) 'Map_Length(4)
        'この座標まで歩く
        pw.WB(CByte(Me.m_GridPos.X))
        pw.WB(CByte(Me.m_GridPos.Y))
        pw.WB(0)
        pw.WriteHex("04FFFF00")
        pw.WD(0) 'Emotion_Partner_Length(4)
        '43 04 01 6c 5c e6 00 00 01 ff ff 00 00 00 00 00
        '01:対象ID 5c:Lv 6c:";"アイコン
    End Sub
End Class
#End Region


''' <summary>
''' キャラクターのステータス計算
''' </summary>
Public Class CharacterStatus

    ''' <summary>
    ''' Inputs to Refresh: m_Race picks the base status table and m_BaseLv feeds the HP formula.
    ''' Refresh does not read m_ExptLv or m_TechLv.
    ''' </summary>
    Public m_Race As Integer
    Public m_BaseLv As Integer
    Public m_ExptLv As Integer
    Public m_TechLv As Integer

    ''' <summary>基本ステータス(StatusElement順)</summary>
    Public m_BaseStatus() As Integer

    ''' <summary>
    ''' Refresh computes only m_MaxHP; the other maxima keep whatever the caller assigned.
    ''' </summary>
    Public m_MaxHP As Integer
    Public m_MaxMP As Integer
    Public m_MaxSP As Integer
    Public m_MaxEP As Integer

    ''' <summary>ステータスの内訳</summary>
    Public Enum StatusElement
        STR = 0
        DEX
        INT
        VIT
        AGI
        MAG
        LUK
        CHA
    End Enum

    ''' <summary>
    ''' 種族の基本ステータスから最大HPを計算する
    ''' </summary>
    Public Sub Refresh()
        Dim nAgi, nCha, nDex, nInt, nLuk, nMag, nStr, nVit As Integer

        ' Races 0 to 3 each have a fixed table in StatusElement order. Any other race leaves
        ' m_BaseStatus unchanged, and if it was never set, the reads below throw a
        ' NullReferenceException.
        Select Case Me.m_Race
            Case 0
                Me.m_BaseStatus = New Integer() {8, 3, 3, 10, 4, 3, 1, 1}
            Case 1
                Me.m_BaseStatus = New Integer() {6, 3, 6, 4, 2, 10, 1, 1}
            Case 2
                Me.m_BaseStatus = New Integer() {10, 5, 1, 1, 5, 8, 1, 1}
            Case 3
                Me.m_BaseStatus = New Integer() {5, 5, 5, 5, 5, 5, 1, 1}
        End Select

        nStr = Me.m_BaseStatus(StatusElement.STR)
        nDex = Me.m_BaseStatus(StatusElement.DEX)
        nInt = Me.m_BaseStatus(StatusElement.INT)
        nVit = Me.m_BaseStatus(StatusElement.VIT)
        nAgi = Me.m_BaseStatus(StatusElement.AGI)
        nMag = Me.m_BaseStatus(StatusElement.MAG)
        nLuk = Me.m_BaseStatus(StatusElement.LUK)
        nCha = Me.m_BaseStatus(StatusElement.CHA)

        ' Max HP is VIT*3 + floor(VIT/5)^2 + BaseLv*2 + floor(BaseLv/5)^2 + 50, where "/" yields a
        ' Double so Floor does the rounding. Race 0 (VIT 10) at level 10 gives 30 + 4 + 20 + 4 +
        ' 50 = 108. Race 3 (VIT 5) at level 1 gives 15 + 1 + 2 + 0 + 50 = 68.
        Me.m_MaxHP = CInt(Math.Floor(nVit * 3 + Math.Pow(Math.Floor(nVit / 5), 2) + Me.m_BaseLv * 2 + Math.Pow(Math.Floor(Me.m_BaseLv / 5), 2) + 50))
    End Sub

End Class


''' <summary>
''' コンフィグファイル/アカウントのレイアウト記述
''' </summary>
<Serializable()> _
Public Class Config

    ''' <summary>EcoFolder</summary>
    Public m_EcoFolder As String

    ''' <summary>DefaultAccount</summary>
    Public m_DefaultAccount As String

    ''' <summary>UniqueCharID</summary>
    Public m_UniqueCharID As Integer

    ''' <summary>MainFormPos</summary>
    Public m_MainFormPos As Point

    ''' <summary>
    ''' Holds four entries, indices 0 to 3.
    ''' </summary>
    Public m_Warehouse(3) As String

    ''' <summary>
    ''' Keeps the most recent keyword first; AddSearchKeyword maintains this order.
    ''' </summary>
    Public m_SeachKeyword As New List(Of String)

    ''' <summary>アカウント/キャラフォルダの内訳</summary>
    Public Enum SubFolder_E
        ''' <summary>
        ''' The values index m_SubFolder, so the enum order must match the folder name array:
        ''' Account 0, Warehouse 1, Inventory 2, Garden 3.
        ''' </summary>
        Account = 0

        Warehouse
        Inventory
        Garden
    End Enum

    ''' <summary>
    ''' The field is private, so XML serialization skips it and the folder names always come from
    ''' this initializer.
    ''' </summary>
    Private m_SubFolder() As String = New String() _
        {"Account", "Warehouse", "Inventory", "Garden"}

    ''' <summary>
    ''' コンフィグファイルのシリアライズ
    ''' </summary>
    Public Function Serialize() As Boolean
        Dim sw As System.IO.StreamWriter = Nothing
        Dim path As String

        ' Writes Config.xml next to the executable, replacing any existing file; the public fields
        ' are what gets saved.
        path = System.IO.Path.Combine(My.Application.Info.DirectoryPath, "Config.xml")

        Try
            sw = New IO.StreamWriter(path)
            Dim xs As New Xml.Serialization.XmlSerializer(GetType(Config))
            xs.Serialize(sw, Me)
            Return True

        Catch ex As Exception
            ' Any failure is shown in a message box and the method returns False instead of
            ' throwing. The Finally block closes the writer on both paths.
            MessageBox.Show(ex.Message)

        Finally
            If sw IsNot Nothing Then sw.Close()
        End Try

        Return False
    End Function

    ''' <summary>
    ''' フォルダーを取得
    ''' </summary>
    Public Function GetSubFolder(ByVal t As SubFolder_E) As String
        Dim path As String
        ' Builds the folder path under the application directory and creates the folder.
        ' CreateDirectory does nothing when the folder already exists, so repeated calls return
        ' the same existing path.
        path = IO.Path.Combine(My.Application.Info.DirectoryPath, Me.m_SubFolder(t))
        IO.Directory.CreateDirectory(path)
        Return path
    End Function

    Public Sub AddSearchKeyword(ByVal s As String)
        ' Moves an existing keyword to the front instead of adding a duplicate; for example,
        ' ["a","b","c"] plus "b" gives ["b","a","c"]. A new keyword is inserted at the front. Each
        ' call also saves the whole config through Serialize.
        If Me.m_SeachKeyword.Contains(s) Then
            Me.m_SeachKeyword.Remove(s)
        End If
        Me.m_SeachKeyword.Insert(0, s)
        Me.Serialize()
    End Sub

End Class
