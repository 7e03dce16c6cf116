' Provides a generic loader that reads Shift-JIS comma-separated rows into a list of
' CsvLine-derived objects. Each accepted row becomes one object holding its raw fields in m_Item.
Imports Microsoft.VisualBasic.FileIO
Imports System.IO

Public Class CsvLine
    Public m_Enabled As Boolean
    Public m_Item() As String
    Public m_ID As Integer

End Class

Public Class CsvReader(Of T As {CsvLine, New})
    Inherits Generic.List(Of T)

    Protected m_HasFieldsEnclosedInQuotes As Boolean

    ''' <summary>
    ''' Decides from a row's first field whether the row is loaded. The default accepts numeric
    ''' values, and subclasses can override it.
    ''' </summary>
    Public Overridable Function CheckEnable(ByVal s As String) As Boolean
        Return IsNumeric(s)
    End Function

    ''' <summary>
    ''' Clears earlier rows first, so calling it again replaces the content. Subclasses set
    ''' m_HasFieldsEnclosedInQuotes before calling to control quote handling. Rows that fail to
    ''' parse are skipped, and only m_Item is filled on each new object.
    ''' </summary>
    Public Overridable Sub Initialize(ByVal Data() As Byte)
        Dim Mem As New MemoryStream(Data)
        Dim TFP As New TextFieldParser(Mem, System.Text.Encoding.GetEncoding("SJIS"))
        TFP.TextFieldType = FieldType.Delimited
        TFP.Delimiters = New String() {","}
        TFP.HasFieldsEnclosedInQuotes = m_HasFieldsEnclosedInQuotes
        Clear()

        Do While Not TFP.EndOfData
            Try
                Dim item() As String = TFP.ReadFields
                If CheckEnable(item(0)) Then
                    Add(New T With {
                        .m_Item = item
                        })
                End If
            Catch ex As System.Exception
            End Try
        Loop
        TFP.Close()
        TFP.Dispose()
    End Sub

End Class
