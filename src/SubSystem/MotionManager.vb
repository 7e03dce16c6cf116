' Builds a catalogue of character motions from four master CSV archives and fills ListBoxes from
' it. Create reads the archives in a fixed order. sub_act_tbl.csv supplies the first IDs,
' motion.csv adds names and loop flags, chr_act_tbl.csv fills missing IDs and names, and
' partner_motion_together.csv adds the rest with a placeholder name. The list keeps insertion
' order, and the dictionary keyed by ID lets later passes update the same Motion objects, so both
' must always be changed together. The built manager then fills a ListBox with either the whole
' catalogue or the IDs read from one animation record.
Imports System.Text
Imports System.Windows.Forms

Namespace SubSystem
    Public Class MotionManager
        ''' <summary>
        ''' Display order of motions; each entry is also stored in m_CharaMotionDic under its ID.
        ''' </summary>
        Private m_CharaMotionList As New List(Of Motion)
        Private m_CharaMotionDic As New Dictionary(Of Integer, Motion)
        ''' <summary>
        ''' Scratch buffer for SetPartnerMortionList, resized and overwritten on every call.
        ''' </summary>
        Private m_Data As Byte()

        Public Class ChrActTblCsvReader : Inherits CsvReader(Of CsvLine)
            ''' <summary>
            ''' 再生するかどうかを調べる
            ''' </summary>
            Public Overrides Function CheckEnable(s As String) As Boolean
                Return True
            End Function

        End Class

        ''' <summary>
        ''' Returns Nothing when sub_act_tbl.csv or motion.csv cannot be loaded. The partner pass
        ''' below also depends on the manager existing, so it is skipped in that case too.
        ''' </summary>
        Public Shared Function Create() As MotionManager
            Dim manager As MotionManager = Nothing
            Dim Data = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "sub_act_tbl.csv")
            Dim MotionData = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "motion.csv")
            Dim ChrActData = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "chr_act_tbl.csv")
            Dim ChrTogether = LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "partner_motion_together.csv")
            If Data IsNot Nothing AndAlso MotionData IsNot Nothing Then
                manager = New MotionManager
                Dim CsvReader As New CsvReader(Of CsvLine)
                Dim Item As CsvLine = Nothing, m As Motion
                ' Dictionary.Add throws on a duplicate key, so IDs already taken from
                ' sub_act_tbl.csv are tracked here and skipped when they repeat.
                Dim CommonRegist As New HashSet(Of Integer)
                CsvReader.Initialize(Data)
                For Each Item In CsvReader
                    ' Rows whose first column is not numeric, such as headers, are ignored.
                    If IsNumeric(Item.m_Item(0)) Then
                        '+' "0","歩く","0","","0","0","0","0",
                        '+' "1","走る","1","","0","0","0","0",
                        If Not CommonRegist.Contains(Item.m_Item(0)) Then
                            m = New Motion
                            m.ID = Item.m_Item(0)
                            ' Loop flag 1 is the default until motion.csv overrides it.
                            m.LoopFlag = 1
                            manager.m_CharaMotionList.Add(m)
                            manager.m_CharaMotionDic.Add(m.ID, m)
                            CommonRegist.Add(Item.m_Item(0))
                        End If
                    End If
                Next
                CsvReader.Initialize(MotionData)
                For Each Item In CsvReader
                    ' In motion.csv, column 2 is the ID, column 3 the name and column 4 the loop
                    ' flag. Known IDs are updated in place and keep their list position, and new
                    ' IDs are appended. CByte throws unless column 4 converts to 0–255.
                    If IsNumeric(Item.m_Item(2)) Then
                        If manager.m_CharaMotionDic.ContainsKey(Item.m_Item(2)) Then
                            m = manager.m_CharaMotionDic(Item.m_Item(2))
                            m.Name = Item.m_Item(3)
                            m.LoopFlag = CByte(Item.m_Item(4))
                        Else
                            m = New Motion
                            m.ID = Item.m_Item(2)
                            m.Name = Item.m_Item(3)
                            m.LoopFlag = CByte(Item.m_Item(4))
                            manager.m_CharaMotionList.Add(m)
                            manager.m_CharaMotionDic.Add(m.ID, m)

                        End If
                    End If
                Next

                '+' chr_act_tbl.csvはパック単位の再生IDテーブルだ
                '+' そこからキャラの動作IDを取得できる(条件付きだが)
                Dim ChrActTbl As New ChrActTblCsvReader
                ChrActTbl.Initialize(ChrActData)
                ' The code reads row index 5 as names and row index 7 as motion IDs. Columns 1
                ' through 100 are scanned, so both rows need at least 101 items.
                Dim NameLine = ChrActTbl(5)
                Dim ActLine = ChrActTbl(7)
                For i As Integer = 1 To 100
                    If IsNumeric(ActLine.m_Item(i)) Then
                        Dim ActID As Integer = CInt(ActLine.m_Item(i))
                        Dim m2 As Motion = Nothing
                        ' A name already set from motion.csv is kept; only an empty name is filled
                        ' from this table. New entries keep the default loop flag.
                        If manager.m_CharaMotionDic.TryGetValue(ActID, m2) = False Then
                            m2 = New Motion
                            m2.ID = ActLine.m_Item(i)
                            m2.Name = NameLine.m_Item(i)
                            manager.m_CharaMotionList.Add(m2)
                            manager.m_CharaMotionDic.Add(m2.ID, m2)
                        Else
                            If m2.Name = String.Empty Then
                                m2.Name = NameLine.m_Item(i)
                            End If
                        End If
                        ' The name "死" (death) is shown as "気絶" (faint). This applies whether the
                        ' entry was new or existing.
                        If m2.Name = "死" Then
                            m2.Name = "気絶"
                        End If
                    End If
                Next
            End If
            ' Column 6 holds motion IDs. Only IDs not yet known are added, each with the fixed
            ' partner-link name and loop flag 0; existing entries are left unchanged.
            If ChrTogether IsNot Nothing AndAlso manager IsNot Nothing Then
                Dim ChrTogetherTbl As New CsvReader(Of CsvLine)
                Dim Line As CsvLine
                ChrTogetherTbl.Initialize(ChrTogether)
                For Each Line In ChrTogetherTbl
                    If IsNumeric(Line.m_Item(6)) Then
                        If Not manager.m_CharaMotionDic.ContainsKey(Line.m_Item(6)) Then
                            Dim m As New Motion
                            m.ID = Line.m_Item(6)
                            m.Name = "パートナー連動"
                            m.LoopFlag = 0
                            manager.m_CharaMotionList.Add(m)
                            manager.m_CharaMotionDic.Add(m.ID, m)

                        End If

                    End If
                Next

            End If

            Return manager
        End Function

        Public Sub SetCharaMotionList(ctl As ListBox, Filter As Boolean)
            ctl.Items.Clear()
            For i As Integer = 0 To m_CharaMotionList.Count - 1
                Dim m As Motion = m_CharaMotionList(i)

                '+' Filterの設定
                '+' m.Nameが""でidが111以外なら除外
                If Filter Then
                    ' Example: an unnamed motion with ID 5 is skipped, while an unnamed ID 111 is
                    ' kept. Named motions always pass.
                    If m.Name = "" AndAlso CInt(m.ID) <> 111 Then Continue For
                End If

                ctl.Items.Add(m_CharaMotionList(i))
            Next
        End Sub

        '+' 動作一覧リストを作るが、アニメ名に指定されている場合はそれを採用する
        ''' <summary>
        ''' アニメIDに書かれた動作IDを採用する
        ''' </summary>
        Public Sub SetPartnerMortionList(AttrID As String, ctl As ListBox)
            ' SearchAnimW gives the record's byte size for AttrID, and GetReadBuffer then fills
            ' the buffer. A size of 0 yields an empty array and empty text, so the list is only
            ' cleared.
            Dim dsize As Integer = SearchAnimW(AttrID)

            ' ReDim takes an upper bound, so the buffer holds exactly dsize bytes. The text is
            ' decoded as UTF-16 little-endian.
            ReDim m_Data(dsize - 1)
            GetReadBuffer(m_Data, dsize)
            Dim str As String = Encoding.Unicode.GetString(m_Data)

            ' The text is comma-separated, and non-numeric pieces are dropped. For example,
            ' "12,abc,7" lists motions 12 and 7.
            Dim strs() As String = str.Split(",")
            ctl.Items.Clear()
            For i As Integer = 0 To strs.Length - 1
                If IsNumeric(strs(i)) Then
                    Dim m, m2 As Motion
                    m = New Motion
                    m.ID = strs(i)
                    ' m2 keeps the newly built motion while m is reused as TryGetValue's output. A
                    ' known ID copies its name and loop flag into m2, so the ListBox never holds
                    ' the catalogue entry itself. An unknown ID stays unnamed with loop flag 1.
                    m2 = m
                    m2.LoopFlag = 1
                    If m_CharaMotionDic.TryGetValue(CInt(strs(i)), m) Then
                        m2.Name = m.Name
                        m2.LoopFlag = m.LoopFlag
                    End If
                    ctl.Items.Add(m2)
                End If
            Next
            ' With an empty list, the selection is left unchanged.
            If ctl.Items.Count > 0 Then
                ctl.SelectedIndex = 0
            End If
        End Sub

    End Class
End Namespace
