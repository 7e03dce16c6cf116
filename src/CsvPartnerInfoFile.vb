' Loads a Shift-JIS partner table of ID and name pairs into CsvPartnerInfo objects, kept in file
' order in m_PatnerList and by ID in m_Dict. Both public Create overloads, one from bytes and one
' from a file path, wrap their input in a TextFieldParser and pass it to the private Create that
' does the parsing. Lookups go through m_Dict, and SetListBox fills a ListBox from the list.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Public Class CsvPartnerInfo
    Public m_PartnerID As Integer
    Public m_Name As String
    Public Sub New(ByVal PartnerID As Integer, ByVal Name As String)
        m_PartnerID = PartnerID
        m_Name = Name
    End Sub
    ''' <summary>
    ''' Pads the ID to ten characters so names line up in the ListBox filled by SetListBox.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return m_PartnerID.ToString.PadRight(10) & m_Name
    End Function
End Class

Public Class CsvPartnerInfoFile

    Const CSVPOS_PARTNERID = 0
    Const CSVPOS_NAME = 1

    Public m_PatnerList As New Generic.List(Of CsvPartnerInfo)
    Public m_Dict As New Generic.Dictionary(Of Integer, CsvPartnerInfo)

    Shared Function Create(ByVal Data() As Byte) As CsvPartnerInfoFile
        Dim MemStream As New MemoryStream(Data)
        Dim TFP As New TextFieldParser(MemStream, System.Text.Encoding.GetEncoding("SJIS"))
        Return Create(TFP)
    End Function

    Shared Function Create(ByVal Filename As String) As CsvPartnerInfoFile
        Dim TFP As New TextFieldParser(Filename, System.Text.Encoding.GetEncoding("SJIS"))
        Return Create(TFP)
    End Function

    ''' <summary>
    ''' Keeps only rows whose first field is numeric. Rows with fewer than two fields, malformed
    ''' lines or a repeated partner ID throw and are skipped. Because m_Dict.Add comes first, a
    ''' repeated ID leaves only the first row in both collections. Closes the parser it is given.
    ''' </summary>
    Private Shared Function Create(ByVal TFP As TextFieldParser) As CsvPartnerInfoFile

        Dim CsvPartnerInfoFile As New CsvPartnerInfoFile

        TFP.TextFieldType = FieldType.Delimited
        TFP.Delimiters = New String() {","}

        Do While Not TFP.EndOfData
            Try
                Dim ReadBuff() As String = TFP.ReadFields()
                If IsNumeric(ReadBuff(CSVPOS_PARTNERID)) Then

                    Dim PartnerID As Integer = ReadBuff(CSVPOS_PARTNERID)
                    Dim Name As String = ReadBuff(CSVPOS_NAME)

                    Dim CsvPartnerInfo = New CsvPartnerInfo(PartnerID, Name)

                    CsvPartnerInfoFile.m_Dict.Add(PartnerID, CsvPartnerInfo)
                    CsvPartnerInfoFile.m_PatnerList.Add(CsvPartnerInfo)
                End If
            Catch ex As System.Exception
            End Try
        Loop

        TFP.Close()
        TFP.Dispose()

        Return CsvPartnerInfoFile
    End Function

    ''' <summary>
    ''' Throws KeyNotFoundException for an unknown ID, so call ContainsKey first when the ID may be
    ''' missing.
    ''' </summary>
    Public Function GetElement(ByVal ItemID As Integer) As CsvPartnerInfo
        Return m_Dict(ItemID)
    End Function

    Public Function ContainsKey(ByVal ItemID As Integer) As Boolean
        Return m_Dict.ContainsKey(ItemID)
    End Function

    ''' <summary>
    ''' Replaces the ListBox contents with the partners in file order, and the ListBox shows each
    ''' one through ToString.
    ''' </summary>
    Sub SetListBox(ByVal c As ListBox)
        c.Items.Clear()
        For Each Item In Me.m_PatnerList
            c.Items.Add(Item)
        Next
    End Sub

End Class
