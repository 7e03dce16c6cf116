Imports System.IO

Namespace SubSystem
    Public Class MapManager
        ''' <summary>
        ''' Column indexes within each mapname.csv row: map ID, map name and the optional alternate
        ''' ID.
        ''' </summary>
        Private Const CSVPOS_MAPID As Integer = 0
        Private Const CSVPOS_MAPNAME As Integer = 1
        Private Const CSVPOS_ALTMAPID As Integer = 5
        ''' <summary>
        ''' m_Items keeps file order for SetListBox, and m_Dict indexes the same Map objects by ID
        ''' for GetElement.
        ''' </summary>
        Public m_Items As New List(Of Map)
        Public m_Dict As New Dictionary(Of Integer, Map)

        <DebuggerHidden()>
        Public Shared Function Create() As MapManager
            Dim m As MapManager = Nothing
            Dim MapData As Byte() = LibEcoDr.LoadArchive(LibEcoDr.ArchiveType.ID_MASTER, "mapname.csv")
            If Not (MapData Is Nothing) Then
                m = New MapManager
                ' Rows are decoded as Shift JIS and split on commas.
                Dim Parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(New MemoryStream(MapData), System.Text.Encoding.GetEncoding("SJIS"))
                Dim CSVData As String()
                Parser.TextFieldType = FileIO.FieldType.Delimited
                Parser.Delimiters = New [String]() {","}
                While Not (Parser.EndOfData)
                    Try
                        CSVData = Parser.ReadFields
                        ' Rows whose first column is not numeric, such as a header, are skipped.
                        If (IsNumeric(CSVData(CSVPOS_MAPID))) Then
                            Dim ID As Integer = CInt(CSVData(CSVPOS_MAPID))
                            Dim Name As String = CSVData(CSVPOS_MAPNAME)
                            ' Column 5 is used only when present and numeric. Otherwise the map is
                            ' its own alternate.
                            Dim AltID As Integer = ID
                            If (CSVData.Length > CSVPOS_ALTMAPID AndAlso IsNumeric(CSVData(CSVPOS_ALTMAPID))) Then
                                AltID = CInt(CSVData(CSVPOS_ALTMAPID))
                            End If
                            Dim newMap As New Map(ID, Name, AltID)
                            ' Dictionary.Add throws on a repeated ID before m_Items.Add runs, so
                            ' the first row with that ID wins and the repeat is in neither
                            ' collection.
                            m.m_Dict.Add(ID, newMap)
                            m.m_Items.Add(newMap)
                        End If
                    Catch ex As Exception

                    End Try
                End While
                Parser.Close()
                Parser.Dispose()
            End If
            ' Nothing means mapname.csv did not load; a file with no usable rows gives an empty
            ' manager.
            Return m
        End Function

        Public Sub SetListBox(ByVal c As ListBox, ByVal Filter As String)
            c.Items.Clear()
            For Each item As Map In m_Items
                ' An empty filter lists every map. Otherwise the match is a case-sensitive
                ' substring test.
                If (Filter = String.Empty) OrElse (item.m_MapName.Contains(Filter)) Then
                    c.Items.Add(item)
                End If
            Next
        End Sub

        Public Function GetElement(ByVal MapID As Integer) As Map
            Dim ID As Integer = MapID
            ' IDs 70000000 to 74999999 share the entry for 70000000, and IDs 75000000 to 75099999
            ' share 75000000. An unknown ID throws KeyNotFoundException.
            If (MapID >= 70000000 AndAlso MapID < 75000000) Then
                ID = 70000000
            ElseIf (MapID >= 75000000 AndAlso MapID < 75100000) Then
                ID = 75000000
            End If
            ' For example 72345678 looks up 70000000, while 75100000 is looked up as itself.
            Dim result As Map = m_Dict(ID)
            ' LoadMAP runs on every call, on the instance stored in m_Dict, so every ID in a
            ' shared range gets that same object.
            result.LoadMAP()
            Return result
        End Function
    End Class
End Namespace
