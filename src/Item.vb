''' <summary>
''' Holds one item instance and serialises it into several outgoing packet types through a
''' PacketWriter. WriteItem lays out the shared item body. Each Write_ method starts a fresh packet
''' with Init before adding to it, so it must be the first thing written to pw. GetStoragePos maps a
''' CsvItem equipment position onto the StoragePos slot kept in m_StoragePos.
''' </summary>
<Serializable()> Public Class Item
    Implements ICloneable
    ''' <summary>
    ''' Every field is a value type, so the member-wise copy is fully independent of the original.
    ''' </summary>
    Public Function Clone() As Object Implements ICloneable.Clone
        Return Me.MemberwiseClone
    End Function
    Public m_Index As Integer
    Public m_ItemID As Integer
    Public m_Looks As Integer
    Public m_StoragePos As StoragePos
    Public m_InventoryIx As Integer
    Public m_Atrib As Integer
    Public m_Count As Int16

    Public Enum StoragePos As Byte
        SP_Container = &H0
        Inventory = &H1
        SP_Body = &H2
        SP_Head = &H7
        SP_Head_Accessory = &H8
        SP_Chest_Accessory = &HA
        SP_Tops = &HB
        SP_Bottoms = &HC
        SP_Back = &HD
        SP_Right_Arm = &HE
        SP_Legt_Arm = &HF
        SP_Shoes = &H10
        SP_Socks = &H11
        SP_Partner = &H12
        SP_Effect = &H13
        ''' <summary>
        ''' Equipment slots run from SP_Head (7) to SP_Effect (&amp;H13, 19). SP_Warehouse1 is an
        ''' alias of SP_Warehouse13, and both are 30.
        ''' </summary>
        SP_EquipFirst = SP_Head
        SP_EquipLast = SP_Effect
        SP_Warehouse13 = 30
        SP_Warehouse1 = SP_Warehouse13
        SP_Warehouse2 = 32
        SP_Warehouse4 = 33
        SP_FG_GardenItem = 73
        SP_FG_RoomItem = 74
    End Enum

    ''' <summary>
    ''' Writes a fixed 213-byte body. It starts with a &amp;HD4 byte, then index, item ID and looks
    ''' as big-endian 4-byte values, then the storage byte, inventory index and attribute. After
    ''' fixed filler comes the 2-byte count, then more filler, and last two bytes that depend on
    ''' m_Atrib.
    ''' </summary>
    Private Sub WriteItem(ByVal pw As PacketWriter)
        pw.WriteHex("d4")
        pw.WD(m_Index)
        pw.WD(m_ItemID)
        pw.WD(m_Looks)
        pw.WB(m_StoragePos)
        pw.WD(m_InventoryIx)

        pw.WD(m_Atrib)
        pw.WriteHex("00 1e")
        pw.WriteHex("00 1e")
        pw.WriteHex("00 00")
        pw.WriteHex("00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00 00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00")
        pw.WriteHex("00")
        pw.WW(m_Count)
        pw.WriteHex("00 00")

        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 00")
        pw.WriteHex("00 00 00 00 00 00 00 00  00 00 00 00 00 00 00 01")
        pw.WriteHex("01 00 00 ff ff ff ff 00")

        ' Only an attribute of exactly 2049 writes the alternate final two bytes.
        If m_Atrib = 2049 Then
            pw.WriteHex("41 01")
        Else
            pw.WriteHex("00 00")
        End If
    End Sub


    Public Sub Write_r0203(ByVal pw As PacketWriter)
        ' 515 is &H0203; this packet puts one &H01 byte before the item body.
        pw.Init(515)
        pw.WriteHex("01")
        WriteItem(pw)
    End Sub

    Public Sub Write_r09F8(ByVal pw As PacketWriter)
        pw.Init(2552)
        WriteItem(pw)
    End Sub


    ''' <summary>
    ''' Sends only index and count, six bytes after the header.
    ''' </summary>
    Public Sub Write_r09CF(ByVal pw As PacketWriter)
        pw.Init(2511)
        pw.WD(m_Index)
        pw.WW(m_Count)
    End Sub

    Public Sub Write_r09D4(ByVal pw As PacketWriter)
        pw.Init(2516)
        WriteItem(pw)
    End Sub

    ''' <summary>
    ''' Face, face accessory and head accessory all share SP_Head_Accessory. Any other value falls
    ''' through the Select and returns 0, which is SP_Container.
    ''' </summary>
    Public Shared Function GetStoragePos(ByVal EquipPos As CsvItem.EQ_POS) As StoragePos
        Select Case EquipPos
            Case CsvItem.EQ_POS.EQ_POS_HEAD : Return StoragePos.SP_Head
            Case CsvItem.EQ_POS.EQ_POS_HEAD_ACCE : Return StoragePos.SP_Head_Accessory
            Case CsvItem.EQ_POS.EQ_POS_FACE : Return StoragePos.SP_Head_Accessory
            Case CsvItem.EQ_POS.EQ_POS_FACE_ACCE : Return StoragePos.SP_Head_Accessory
            Case CsvItem.EQ_POS.EQ_POS_CHEST_ACCE : Return StoragePos.SP_Chest_Accessory
            Case CsvItem.EQ_POS.EQ_POS_TOPS : Return StoragePos.SP_Tops
            Case CsvItem.EQ_POS.EQ_POS_BOTTOMS : Return StoragePos.SP_Bottoms
            Case CsvItem.EQ_POS.EQ_POS_BACKPACK : Return StoragePos.SP_Back
            Case CsvItem.EQ_POS.EQ_POS_RIGHT : Return StoragePos.SP_Right_Arm
            Case CsvItem.EQ_POS.EQ_POS_LEFT : Return StoragePos.SP_Legt_Arm
            Case CsvItem.EQ_POS.EQ_POS_SHOES : Return StoragePos.SP_Shoes
            Case CsvItem.EQ_POS.EQ_POS_SOCKS : Return StoragePos.SP_Socks
            Case CsvItem.EQ_POS.EQ_POS_PARTNER : Return StoragePos.SP_Partner
            Case CsvItem.EQ_POS.EQ_POS_EFFECT : Return StoragePos.SP_Effect

        End Select
    End Function

End Class
