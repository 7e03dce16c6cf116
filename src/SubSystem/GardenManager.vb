' Keeps one account's garden: a Garden object saved as XML, the furniture placed in it, and what
' happens when a piece of furniture is used. The constructor reads furniture.csv into an ID-keyed
' table and fills a fixed sky-event table. Create then builds the save file name from account and
' number, seeds default base units and loads any existing file over them. Placement calls pass
' through to the garden's layout list. UseFurniture reads a layout's CSV row and either toggles a
' motion or stores the layout and event for a later GetMenuData call, and Write_Furniture streams
' room or garden layouts as count-prefixed column blocks.
Imports System.IO
Imports System.Xml.Serialization

Namespace SubSystem
    Public Class GardenManager
        ''' <summary>
        ''' Furniture CSV table indexed by the integer in each row's first column, so rows can be
        ''' found by item ID.
        ''' </summary>
        Private Class CsvFurniture
            Inherits CsvReader(Of CsvLine)
            Private m_Dict As Dictionary(Of Integer, CsvLine)
            Public Sub New()
                MyBase.New()
                m_Dict = New Dictionary(Of Integer, CsvLine)
            End Sub
            ''' <summary>
            ''' The base parse must run first so that enumerating Me yields the rows. Column 0 goes
            ''' through CInt, and a repeated ID makes Dictionary.Add throw ArgumentException.
            ''' </summary>
            Public Overrides Sub Initialize(ByVal Data() As Byte)
                MyBase.Initialize(Data)
                For Each item As CsvLine In Me
                    item.m_ID = CInt(item.m_Item(0))
                    m_Dict.Add(item.m_ID, item)
                Next
            End Sub
            ''' <summary>
            ''' Indexes the dictionary directly, so an ID missing from the CSV raises
            ''' KeyNotFoundException; ContainsKey can be checked first.
            ''' </summary>
            Public Function GetElement(ByVal ItemID As Integer) As CsvLine
                Return m_Dict(ItemID)
            End Function
            Public Function ContainsKey(ByVal ItemID As Integer) As Boolean
                Return m_Dict.ContainsKey(ItemID)
            End Function
        End Class
        ''' <summary>
        ''' Only Simple and Smooth get their own motion pairs in GetAnim; every other member takes
        ''' the Case Else pair.
        ''' </summary>
        Private Enum FurnitureAnimType
            None
            Simple
            Smooth
            Ver3
            Ver4
            OpenAir
        End Enum
        Private Class FurnitureEvent
            Public EventID As Integer
            Public ID As Integer
            Public AnimType As FurnitureAnimType
        End Class
        ''' <summary>
        ''' Keyed by EventID. Adding an existing EventID throws, and the animation type defaults to
        ''' Simple when omitted.
        ''' </summary>
        Private Class FurnitureEventList
            Inherits Dictionary(Of Integer, FurnitureEvent)
            Public Sub AddEvent(ByVal EventID As Integer, ID As Integer, Optional A As FurnitureAnimType = FurnitureAnimType.Simple)
                Dim NewEvent As New FurnitureEvent
                With NewEvent
                    .EventID = EventID
                    .AnimType = A
                    .ID = ID
                End With
                Me.Add(EventID, NewEvent)
            End Sub
        End Class
        ''' <summary>
        ''' Maps each listed event ID to a sky ID from 4 to 25 in order. Clearing first lets this
        ''' run again without duplicate-key errors.
        ''' </summary>
        Private Sub SetSkyEventList()
            m_SkyEventList.Clear()
            m_SkyEventList.AddEvent(31163201, 4, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31116300, 5, FurnitureAnimType.None)
            m_SkyEventList.AddEvent(31116600, 6, FurnitureAnimType.None)
            m_SkyEventList.AddEvent(31117500, 7, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31120800, 8, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31118700, 9, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31165400, 10, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31071000, 11, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31071100, 12, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31102800, 13, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31119700, 14, FurnitureAnimType.Smooth)
            m_SkyEventList.AddEvent(31071200, 15, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31103800, 16, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31092300, 17, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31169300, 18, FurnitureAnimType.Smooth)
            m_SkyEventList.AddEvent(31121500, 19, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31151300, 20, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31151700, 21, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31152400, 22, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31153400, 23, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31158900, 24, FurnitureAnimType.Simple)
            m_SkyEventList.AddEvent(31159500, 25, FurnitureAnimType.Simple)
        End Sub
        Public m_Garden As Garden
        Private m_CsvFurniture As New CsvFurniture
        Public m_InRide As Boolean
        Public m_Filename As String
        Private m_SkyEventList As New FurnitureEventList
        ''' <summary>
        ''' Menu state written by UseFurniture and read back by GetMenuData.
        ''' </summary>
        Private m_MenuFurniture As Layout
        Private m_MenuCsvItem As CsvLine
        Private m_MenuSkyEvent As FurnitureEvent
        ''' <summary>
        ''' Returns False after showing the message for any failure. If XML parsing fails, m_Garden
        ''' keeps its old value; if VerifyItem throws, m_Garden has already been replaced.
        ''' </summary>
        Public Function Deserialize(ByVal filename As String) As Boolean
            Dim s As StreamReader = Nothing
            Dim serializer As XmlSerializer = Nothing
            Try
                s = New StreamReader(filename)
                serializer = New XmlSerializer(GetType(Garden))
                m_Garden = DirectCast(serializer.Deserialize(s), Garden)
                m_Garden.VerifyItem()
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                If Not (s Is Nothing) Then
                    s.Close()
                    s.Dispose()
                End If
            End Try
            Return False
        End Function
        ''' <summary>
        ''' Writes to a temporary file first, so a failed serialization leaves the existing save
        ''' untouched.
        ''' </summary>
        Public Function Serialize(ByVal filename As String) As Boolean
            Dim dirname As String = Path.GetDirectoryName(filename)
            If Not Directory.Exists(dirname) Then
                Directory.CreateDirectory(dirname)
            End If
            Dim tempfilename As String = filename & ".tmp"
            Dim s As New StreamWriter(tempfilename)
            Dim serializer As New XmlSerializer(GetType(Garden))
            Try
                serializer.Serialize(s, m_Garden)
                s.Close()
                ' Rotation order: drop the old .bak, rename the current save to .bak, then move
                ' the .tmp into place. The previous save therefore survives as the backup.
                If (File.Exists(filename & ".bak")) Then
                    File.Delete(filename & ".bak")
                End If
                If (File.Exists(filename)) Then
                    File.Move(filename, filename & ".bak")
                End If
                File.Move(tempfilename, filename)
                Return True
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                s.Close()
                s.Dispose()
            End Try
            Return False
        End Function
        Public Sub New()
            ' The CSV table must be loaded here because UseFurniture looks up rows from it.
            Dim csvdata() As Byte = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "furniture.csv")
            m_CsvFurniture.Initialize(csvdata)
            SetSkyEventList()
        End Sub
        ''' <summary>
        ''' Example: AccName "abc" and Num 2 give "FG_abc_2.xml". The defaults below stand unless
        ''' that file exists in the Garden subfolder and deserializes.
        ''' </summary>
        Public Sub Create(ByVal AccName As String, ByVal Num As Integer)
            m_Garden = New Garden
            With Me
                .m_Filename = "FG_" & AccName & "_" & Num.ToString & ".xml"
                .m_Garden.BaseUnit(0) = 0
                .m_Garden.BaseUnit(1) = 0
                .m_Garden.BaseUnit(2) = 0
                ' A nonzero slot 3 is what HasHouse checks, so a new garden counts as having a
                ' house until a loaded file says otherwise.
                .m_Garden.BaseUnit(3) = 30001200
                .m_Garden.BaseUnit(4) = 0
                .m_Garden.BaseUnit(5) = 0
                .m_Garden.BaseUnit(6) = 0
                .m_Garden.BaseUnit(7) = 0
                .m_Garden.BaseUnit(8) = 0
            End With
            Dim fullpath As String = Path.Combine(theApp.m_Config.GetSubFolder(Config.SubFolder_E.Garden), m_Filename)
            If (File.Exists(fullpath)) Then
                Try
                    Me.Deserialize(fullpath)
                Catch ex As Exception
                    MessageBox.Show(fullpath & "が読み込めませんでした。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            End If
        End Sub
        Public Function HasHouse() As Boolean
            Return m_Garden.BaseUnit(3) <> 0
        End Function
        ''' <summary>
        ''' IsRoom is forwarded so the layout list can record where the item is stored.
        ''' </summary>
        Public Function PutFurniture(ByVal IsRoom As Boolean, ByVal FurnitureItem As Item, ByVal LocRot() As Short) As Layout
            Return m_Garden.FurnitureLayoutList.AddFurniture(FurnitureItem, LocRot, IsRoom)
        End Function
        Public Sub MoveFurniture(ByVal IsRoom As Boolean, ByVal InstanceID As Integer, ByVal LocRot() As Short)
            m_Garden.FurnitureLayoutList.Move(InstanceID, LocRot)
        End Sub
        Public Function RemoveFurniture(ByVal IsRoom As Boolean, ByVal InstanceID As Integer) As Item
            Return m_Garden.FurnitureLayoutList.RemoveFurniture(InstanceID)
        End Function
        ''' <summary>
        ''' Returns Nothing when no layout has that instance ID.
        ''' </summary>
        Public Function GetFurniture(ByVal InstanceID As Integer) As Item
            Dim l As Layout = m_Garden.FurnitureLayoutList.GetFurniture(InstanceID)
            If (l Is Nothing) Then Return Nothing
            Return l.FurnitureItem
        End Function
        Public Enum UseResult
            None
            Motion
            SkyMenu
            PartnerMenu
        End Enum
        ''' <summary>
        ''' The outcome depends on column 7 of the furniture's CSV row. EventID is written even when
        ''' the result is None, as long as the row was found.
        ''' </summary>
        Public Function UseFurniture(ByVal InstanceID As Integer, ByRef Motion1 As Short, ByRef Motion2 As Short, ByRef EventID As Integer) As UseResult
            Dim l As Layout = m_Garden.FurnitureLayoutList.GetFurniture(InstanceID)
            If (l Is Nothing) Then Return UseResult.None
            Dim c As CsvLine = m_CsvFurniture.GetElement(l.ItemID)
            If (c Is Nothing) Then Return UseResult.None
            EventID = CInt(c.m_Item(7))
            ' Toggles the layout's stored motion. 111 becomes 622 and any other value becomes 111,
            ' and both outputs receive the new value.
            If (EventID = 31070000) Then
                If (l.MotionID = 111) Then
                    l.MotionID = 622
                Else
                    l.MotionID = 111
                End If
                Motion1 = l.MotionID
                Motion2 = l.MotionID
                Return UseResult.Motion
            ElseIf (EventID = 31300000) Then
                m_MenuFurniture = l
                m_MenuCsvItem = c
                Return UseResult.PartnerMenu
            Else
                Dim e As FurnitureEvent = Nothing
                ' Only events listed by SetSkyEventList open the sky menu. Any other event ID
                ' falls through to None.
                If (m_SkyEventList.TryGetValue(EventID, e)) Then
                    m_MenuFurniture = l
                    m_MenuCsvItem = c
                    m_MenuSkyEvent = e
                    Return UseResult.SkyMenu
                End If
            End If
            Return UseResult.None
        End Function
        ''' <summary>
        ''' Returns -1 for an event ID not in the sky table. For example, 31163201 gives 4.
        ''' </summary>
        Public Function GetSkyID(ByVal EventID As Integer) As Integer
            Dim e As FurnitureEvent = Nothing
            If (m_SkyEventList.TryGetValue(EventID, e)) Then
                Return e.ID
            End If
            Return -1
        End Function
        ''' <summary>
        ''' Reads state left by the last UseFurniture call that returned SkyMenu. m_MenuSkyEvent
        ''' stays Nothing until such a call.
        ''' </summary>
        Public Sub GetMenuData(ByVal IsDefault As Boolean, ByRef InstanceID As Integer, ByRef Motion1 As Short, ByRef Motion2 As Short)
            InstanceID = m_MenuFurniture.InstanceID
            GetAnim(m_MenuSkyEvent.AnimType, IsDefault, Motion1, Motion2)
        End Sub
        ''' <summary>
        ''' Example: Smooth with IsDefault False gives 621 and 622. Simple gives 111/111 by default
        ''' and 622/622 otherwise. None, Ver3, Ver4 and OpenAir always give 111/111.
        ''' </summary>
        Private Sub GetAnim(ByVal A As FurnitureAnimType, ByVal IsDefault As Boolean, ByRef Motion1 As Short, ByRef Motion2 As Short)
            Select Case A
                Case FurnitureAnimType.Simple
                    If (IsDefault) Then
                        Motion1 = 111
                        Motion2 = 111
                    Else
                        Motion1 = 622
                        Motion2 = 622
                    End If
                Case FurnitureAnimType.Smooth
                    If (IsDefault) Then
                        Motion1 = 623
                        Motion2 = 111
                    Else
                        Motion1 = 621
                        Motion2 = 622
                    End If
                Case Else
                    Motion1 = 111
                    Motion2 = 111
            End Select
        End Sub
        ''' <summary>
        ''' Writes twelve blocks, one per column, and every block starts with the filtered count.
        ''' Example: two matching layouts give a leading 2 in each block, followed by two values.
        ''' </summary>
        Public Sub Write_Furniture(ByVal pw As PacketWriter, ByVal IsRoom As Boolean)
            Dim i As Integer = 0
            Dim SendList As New LayoutList
            For Each LayoutItem As Layout In m_Garden.FurnitureLayoutList
                ' Room requests take SP_FG_RoomItem layouts and garden requests take
                ' SP_FG_GardenItem. Layouts stored anywhere else are never sent.
                If (IsRoom = True AndAlso LayoutItem.Pos = Item.StoragePos.SP_FG_RoomItem) OrElse _
                    (IsRoom = False AndAlso LayoutItem.Pos = Item.StoragePos.SP_FG_GardenItem) Then
                    SendList.Add(LayoutItem)
                End If
            Next
            ' CByte throws OverflowException if more than 255 layouts match.
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WD(SendList(i).InstanceID)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WD(SendList(i).ItemID)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WD(SendList(i).Looks)
            Next
            ' This block carries a zero for every layout instead of a layout field.
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WB(0)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).X)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).Y)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).Z)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).RX)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).RY)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).RZ)
            Next
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                pw.WW(SendList(i).MotionID)
            Next
            ' Names come from the item manager's CSV entry for each ItemID.
            pw.WB(CByte(SendList.Count))
            For i = 0 To SendList.Count - 1
                Dim c As CsvItem = theApp.m_ItemManager.GetElement(SendList(i).ItemID)
                pw.WriteTSTR(c.m_Name)
            Next
        End Sub
    End Class
End Namespace
