' Keeps one account's four character slots, saves and loads them as an XML file, and builds
' outgoing packets from them. Deserialize reads a file and pads older equipment arrays, while
' Serialize writes the whole account back and creates the folder first. The instance
' CreateCharacter and DeleteCharacter read a request from a PacketReader, change one slot, then
' save the whole account at once. WriteR0028 and WriteR0029 build packets 40 and 41 from the
' current slots. SelectCharacter sets m_SelectedCharacter, which is left out of the XML.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Xml.Serialization

<Serializable()> _
Public Class Account
    Public Name As String
    Public MailAddress As String

    ''' <summary>
    ''' The array bounds and every loop in this class are written as 0 To 3 rather than from this
    ''' constant, so they have to change together.
    ''' </summary>
    Public Const MAX_CHAR_COUNT As Integer = 4

    ''' <summary>
    ''' The constructor fills every slot and DeleteCharacter puts back a fresh Character, so an
    ''' empty slot is a blank Character rather than Nothing.
    ''' </summary>
    Public m_Character(0 To 3) As Character
    ''' <summary>
    ''' Because it is not serialized, this is Nothing after Deserialize until SelectCharacter is
    ''' called.
    ''' </summary>
    <XmlIgnore()> Public m_SelectedCharacter As Character

    ''' <summary>
    ''' XmlSerializer needs this public parameterless constructor.
    ''' </summary>
    Public Sub New()
        Me.m_Character(0) = New Character
        Me.m_Character(1) = New Character
        Me.m_Character(2) = New Character
        Me.m_Character(3) = New Character
    End Sub

    Public Shared Function Deserialize(ByVal filename As String) As Account
        Dim sr As StreamReader = Nothing
        Dim xs As XmlSerializer = Nothing
        Dim result As Account = Nothing

        Try
            sr = New StreamReader(filename)
            xs = New XmlSerializer(GetType(Account))
            ' On any exception the message is shown and whatever result holds is returned: Nothing
            ' if reading failed, or the loaded account if only the padding loop failed.
            result = DirectCast(xs.Deserialize(sr), Account)

            ' Backward compatibility
            For i = 0 To 3
                ' Equip arrays from older files shorter than 14 are grown to 14 slots (0 To 13);
                ' existing entries are kept and the new ones are 0.
                If result.m_Character(i).Equip.Length < 14 Then
                    ReDim Preserve result.m_Character(i).Equip(0 To 13)
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ' sr stays Nothing when the StreamReader constructor itself throws, for example on a
            ' missing file, so Close is guarded.
            If sr IsNot Nothing Then
                sr.Close()
                sr.Dispose()
            End If
        End Try
        Return result
    End Function

    Public Shared Function Serialize(ByVal filename As String, ByVal m As Account) As Boolean
        Dim dirname As String = Path.GetDirectoryName(filename)
        ' Directory creation and the StreamWriter and XmlSerializer constructors sit outside the
        ' Try, so their exceptions reach the caller instead of giving False.
        If Not Directory.Exists(dirname) Then
            Directory.CreateDirectory(dirname)
        End If

        Dim sw As New StreamWriter(filename)
        Dim xs As New XmlSerializer(GetType(Account))
        Try
            xs.Serialize(sw, m)
            ' Finally still runs after this Return, so the file is closed before the caller sees
            ' True.
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            sw.Close()
            sw.Dispose()
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Packet 40 sends one block per field, and each block is a count byte of MAX_CHAR_COUNT
    ''' followed by one value per slot in slot order. Block order and value widths make up the wire
    ''' layout. CByte throws OverflowException for a quest value outside 0 to 255.
    ''' </summary>
    Public Sub WriteR0028(ByVal pw As PacketWriter)
        pw.Init(40)
        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.WriteTSTR(m_Character(i).chara_name)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).race)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).form)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).sex)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).hair)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).haircolor)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).wig)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).unknown2)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).face)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            ' CShort puts these two fields on the wire as 16-bit values and throws
            ' OverflowException outside -32768 to 32767.
            pw.Write(CShort(m_Character(i).base_lv))
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(CShort(m_Character(i).ex))
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).wing)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).wingcolor)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).job)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).m_MapID)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).lv_base)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).lv_job1)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(CByte(m_Character(i).quest))
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).lv_job2x)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).lv_job2t)
        Next

        pw.Write(CByte(MAX_CHAR_COUNT))
        For i = 0 To 3
            pw.Write(m_Character(i).lv_job3)
        Next
    End Sub

    Public Sub WriteR0029(ByVal pw As PacketWriter)
        pw.Init(41)

        For i = 0 To 3
            With m_Character(i)
                ' Each slot's EquipToLooks runs just before its m_EquipLooks is written, one block
                ' per slot from 0 to 3.
                .EquipToLooks()
                pw.WAD(.m_EquipLooks)
            End With
        Next
    End Sub

    ''' <summary>
    ''' Returns 0 on success, -1 for a slot, race or sex out of range or a failed save, -100 for a
    ''' name over 16 characters and -97 for one under 2. All fields are read before any check. An
    ''' occupied slot is overwritten without a check.
    ''' </summary>
    Public Function CreateCharacter(ByVal pr As PacketReader) As Integer
        Dim result As Integer = 0
        Dim charNum As Byte = pr.ReadByte
        Dim charName As String = pr.ReadTSTR
        Dim charRace As Byte = pr.ReadByte
        Dim charSex As Byte = pr.ReadByte
        Dim charHair As Short = pr.ReadInt16
        Dim charHairColor As Byte = pr.ReadByte
        Dim charFace As Short = pr.ReadInt16

        If charNum >= MAX_CHAR_COUNT Then
            Return -1
        End If

        ' Len of a Nothing string is 0, so a missing name yields -97.
        If Len(charName) > 16 Then
            Return -100
        End If

        If Len(charName) < 2 Then
            Return -97
        End If

        If charRace > 3 Then
            Return -1
        End If

        If charSex > 1 Then
            Return -1
        End If

        ' The slot object is filled in place, so if the save below fails the in-memory account
        ' already holds the new character.
        Account.CreateCharacter(m_Character(charNum), charName, charRace, charSex, charHair, charHairColor, charFace)

        ' Create and delete both save to Name & ".xml" in the account subfolder, replacing that
        ' account's file.
        Dim strFilename As String = Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), Name & ".xml")
        If Serialize(strFilename, Me) = False Then
            Return -1
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns &amp;H0 on success and &amp;HFF for a slot index of 4 or more or a failed save.
    ''' </summary>
    Public Function DeleteCharacter(ByVal pr As PacketReader) As Byte
        Dim result As Integer = 0
        Dim charNum As Byte = pr.ReadByte
        Dim charName As String = pr.ReadTSTR
        If charNum >= MAX_CHAR_COUNT Then
            Return &HFF
        End If

        m_Character(charNum) = New Character

        Dim strFilename As String = Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Account), Name & ".xml")
        If Serialize(strFilename, Me) = False Then
            Return &HFF
        End If

        Return &H0
    End Function

    ''' <summary>
    ''' index is not range-checked, and a value outside 0 to 3 throws IndexOutOfRangeException. The
    ''' selection refers to the same object as the slot, so changes through either are seen by both.
    ''' </summary>
    Public Sub SelectCharacter(ByVal index As Integer)
        m_SelectedCharacter = m_Character(index)
    End Sub

    ''' <summary>
    ''' Changes the given Character and returns that same object. Each call takes a new instance ID
    ''' and a new unique character ID.
    ''' </summary>
    Public Shared Function CreateCharacter(ByVal c As Character, ByVal Name As String, ByVal Race As Byte, ByVal Sex As Byte, ByVal Hair As Short, ByVal HairColor As Byte, ByVal Face As Short) As Character
        c.m_InstanceId = theApp.GetNextInstanceID(EcoDresserverApp.InstanceIDSpec.Character)

        c.chara_id = theApp.GetNewUniqueCharID
        c.chara_name = Name
        c.race = Race
        c.form = 0
        c.sex = Sex
        c.hair = Hair
        c.haircolor = HairColor
        c.wig = -1
        c.unknown2 = &HFF
        c.face = Face
        c.base_lv = 0
        c.ex = 0
        c.wing = 0
        c.wingcolor = 0
        c.job = 0

        c.lv_base = 1
        c.lv_job1 = 0
        c.quest = 8
        c.lv_job2x = 0
        c.lv_job2t = 0
        c.lv_job3 = 0

        c.m_MapID = 10023000
        ' This needs Equip to hold at least 14 entries, which Deserialize ensures for loaded
        ' files.
        For i = 0 To 13
            c.Equip(i) = 0
        Next

        ' Races 0 to 2 get tops and bottoms offset by race, so race 1 gets tops 60156401. Race 3
        ' gets a face item, and its other pieces are offset by Sex * 50, so sex 1 gets tops
        ' 50000950.
        If Race < 3 Then
            c.Equip(CsvItem.EQ_POS.EQ_POS_TOPS) = 60156400 + Race
            c.Equip(CsvItem.EQ_POS.EQ_POS_BOTTOMS) = 50240500 + Race
            c.Equip(CsvItem.EQ_POS.EQ_POS_SHOES) = 50240600
        Else
            c.Equip(CsvItem.EQ_POS.EQ_POS_FACE) = 50111700
            c.Equip(CsvItem.EQ_POS.EQ_POS_TOPS) = 50000900 + Sex * 50
            c.Equip(CsvItem.EQ_POS.EQ_POS_BOTTOMS) = 50068500 + Sex * 50
            c.Equip(CsvItem.EQ_POS.EQ_POS_SHOES) = 50060300 + Sex * 50
        End If

        Return c
    End Function
End Class
