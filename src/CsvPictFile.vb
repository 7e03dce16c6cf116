' Loads a Shift-JIS picture table into CsvPict objects, each with an ID, a name and one attribute
' string. The objects are kept in file order in m_PictList and by ID in m_Dict.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Public Class CsvPict
    Public m_PictID As Integer
    Public m_Name As String
    Public m_Attr0 As String
    Public Sub New(ByVal PictID As Integer, ByVal Name As String, ByVal Attr0 As String)
        m_PictID = PictID
        m_Name = Name
        m_Attr0 = Attr0
    End Sub
End Class

Public Class CsvPictFile

    Const CSVPOS_PICTID As Integer = 0
    Const CSVPOS_NAME As Integer = 1
    Const CSVPOS_ATTR0 = 2

    Public m_PictList As New Generic.List(Of CsvPict)
    Public m_Dict As New Generic.Dictionary(Of Integer, CsvPict)

    ''' <summary>
    ''' A row is kept only when its first field is numeric. Rows with fewer than three fields or a
    ''' repeated picture ID throw and are skipped. Because m_Dict.Add runs before the list add, the
    ''' first row for an ID is the one kept.
    ''' </summary>
    Shared Function Create(ByVal Data() As Byte) As CsvPictFile

        Dim MemStream As New MemoryStream(Data)
        Dim TFP As New TextFieldParser(MemStream, System.Text.Encoding.GetEncoding("SJIS"))

        Dim CsvPictFile As New CsvPictFile

        TFP.TextFieldType = FieldType.Delimited
        TFP.Delimiters = New String() {","}

        Do While Not TFP.EndOfData
            Try
                Dim ReadBuff() As String = TFP.ReadFields()
                If IsNumeric(ReadBuff(CSVPOS_PICTID)) Then

                    Dim PictID As Integer = ReadBuff(CSVPOS_PICTID)
                    Dim Name As String = ReadBuff(CSVPOS_NAME)
                    Dim Attr0 As String = ReadBuff(CSVPOS_ATTR0)

                    Dim CsvPict = New CsvPict(PictID, Name, Attr0)

                    CsvPictFile.m_Dict.Add(PictID, CsvPict)
                    CsvPictFile.m_PictList.Add(CsvPict)
                End If
            Catch ex As System.Exception
            End Try
        Loop

        TFP.Close()
        TFP.Dispose()

        Return CsvPictFile
    End Function

    ''' <summary>
    ''' The indexer throws KeyNotFoundException for an unknown ID, so check ContainsKey when unsure.
    ''' </summary>
    Public Function GetElement(ByVal PictID As Integer) As CsvPict
        Return m_Dict(PictID)
    End Function

    Public Function ContainsKey(ByVal PictID As Integer) As Boolean
        Return m_Dict.ContainsKey(PictID)
    End Function

End Class
