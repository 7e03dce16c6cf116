' Describes one map by ID, name and fallback ID, and loads its warp entries and size from archived
' binary files on first request. A flag caches each successful load. After LoadMAP has set the
' size, ToGridLocation and ToNormalLocation convert between origin-centred map coordinates and
' 100-unit grid cells. SetListView shows the loaded warps in a ListView.
Imports System.IO

Namespace SubSystem
    Public Class Map
        Public Class EEF
            Public m_ID As Integer
            Public m_Name As String
            Public m_X As Byte
            Public m_Y As Byte
            Sub New(ByVal ID As Integer, ByVal Name As String, ByVal X As Byte, ByVal Y As Byte)
                m_ID = ID
                m_Name = Name
                m_X = X
                m_Y = Y
            End Sub
        End Class

        Public m_MapID As Integer
        Public m_MapName As String
        Public m_AltMapID As Integer
        Private m_EFFLoaded As Boolean
        Private m_MAPLoaded As Boolean
        ''' <summary>
        ''' Created empty by each LoadWarp call that has not already succeeded, and stays Nothing
        ''' before the first call.
        ''' </summary>
        Public m_Effs As List(Of EEF)
        Public m_MapSize As Size
        Public m_Field(,) As Byte

        Sub New(ByVal MapID As Integer, ByVal MapName As String, ByVal AltMapID As Integer)
            m_MapID = MapID
            m_MapName = MapName
            m_AltMapID = AltMapID
            m_EFFLoaded = False
            m_MAPLoaded = False
        End Sub

        Public Overrides Function ToString() As String
            Return m_MapID.ToString.PadRight(10) & m_MapName
        End Function

        ''' <summary>
        ''' Falls back to the alternate map's .eef when the map's own file is missing. If neither
        ''' exists it returns True with an empty list and leaves the flag unset, so the next call
        ''' tries again.
        ''' </summary>
        Public Function LoadWarp() As Boolean
            If (m_EFFLoaded = True) Then Return True
            m_Effs = New List(Of EEF)
            Dim br As BinaryReader = Nothing
            Dim filename As String
            Dim warp As EEF
            Try
                filename = m_MapID.ToString & ".eef"
                Dim csvdata As Byte() = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MAP_ARC, filename)
                If (csvdata Is Nothing) Then
                    filename = m_AltMapID.ToString & ".eef"
                    csvdata = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MAP_ARC, filename)
                    If (csvdata Is Nothing) Then
                        Return True
                    End If
                End If
                ' Layout: Int32 version, Int32 count, then per entry an Int16 ID, a 16-byte ASCII
                ' name, two bytes, and three Int16 values. Version 2 adds an extra Int32, making
                ' an entry 30 bytes instead of 26.
                br = New BinaryReader(New MemoryStream(csvdata))
                Dim eefv As Integer = br.ReadInt32
                Dim eefc As Integer = br.ReadInt32
                Dim ID As Integer
                Dim Name As String
                Dim Assign As Byte
                Dim Color As Byte
                Dim X As Short
                Dim Y As Short
                Dim Unk As Short
                Dim namebuf As Byte()
                For i As Integer = 0 To eefc - 1
                    ID = br.ReadInt16
                    namebuf = New Byte(15) {}
                    br.Read(namebuf, 0, 16)
                    ' The full 16 bytes are decoded, so any padding bytes remain in the name.
                    Name = System.Text.Encoding.ASCII.GetString(namebuf)
                    Assign = br.ReadByte
                    Color = br.ReadByte
                    X = br.ReadInt16
                    Y = br.ReadInt16
                    Unk = br.ReadInt16
                    If (eefv = 2) Then br.ReadInt32()
                    ' X and Y are Shorts passed as Bytes, so values outside 0–255 throw
                    ' OverflowException, which the Catch turns into False with a partly filled
                    ' list.
                    warp = New EEF(ID, Name, X, Y)
                    m_Effs.Add(warp)
                Next
                m_EFFLoaded = True
            Catch ex As Exception
                Return False
            Finally
                If Not (br Is Nothing) Then
                    br.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' A missing .map file returns True but leaves the size at zero and the flag unset.
        ''' </summary>
        Public Function LoadMAP() As Boolean
            If (m_MAPLoaded = True) Then Return True
            Dim br As BinaryReader = Nothing
            Dim filename As String
            Try
                filename = m_MapID.ToString & ".map"
                Dim csvdata As Byte() = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MAP, filename)
                If (csvdata Is Nothing) Then
                    Return True
                End If
                br = New BinaryReader(New MemoryStream(csvdata))
                ' Width and height are two Int16 values starting at byte 36.
                br.BaseStream.Seek(36, SeekOrigin.Begin)
                m_MapSize.Width = br.ReadInt16
                m_MapSize.Height = br.ReadInt16
                m_MAPLoaded = True
            Catch ex As Exception
                Return False
            Finally
                If Not (br Is Nothing) Then
                    br.Close()
                End If
            End Try
            Return True
        End Function

        ''' <summary>
        ''' 座標を1メートルの長方形の中に座標を納める
        ''' </summary>
        Public Function ToGridLocation(ByVal p As Point) As Point
            ' Example: a 10×10 map gives ox -500 and oy 500. Point (-500, 500) maps to cell (0,
            ' 0), and (450, -450) maps to (9, 9), with Y growing downward.
            Dim ox As Integer = -m_MapSize.Width * 50
            Dim oy As Integer = m_MapSize.Height * 50
            Return New Point((p.X - ox) \ 100, (oy - p.Y) \ 100)
        End Function

        ''' <summary>
        ''' Inverse of ToGridLocation that returns the cell centre. On a 10×10 map, cell (0, 0)
        ''' gives (-450, 450), which maps back to (0, 0).
        ''' </summary>
        Public Function ToNormalLocation(ByVal p As Point) As Point
            Dim ox As Integer = -m_MapSize.Width * 50 + 50
            Dim oy As Integer = m_MapSize.Height * 50 - 50
            Return New Point((p.X * 100 + ox), (oy - p.Y * 100))
        End Function

        ''' <summary>
        ''' m_Effs must have been created by LoadWarp first. The first column is a 1-based row
        ''' number, and each row's Tag holds its EEF.
        ''' </summary>
        Public Sub SetListView(ByVal c As ListView)
            Dim i As Integer = 0
            With c
                Try
                    .BeginUpdate()
                    .Items.Clear()
                    For Each warp As EEF In m_Effs
                        i += 1
                        Dim item As ListViewItem = c.Items.Add(i.ToString)
                        item.SubItems.Add(warp.m_ID.ToString)
                        item.SubItems.Add(warp.m_Name)
                        item.SubItems.Add(warp.m_X.ToString)
                        item.SubItems.Add(warp.m_Y.ToString)
                        item.Tag = warp
                    Next
                Finally
                    .EndUpdate()
                End Try
            End With
        End Sub
    End Class
End Namespace
