Imports System.IO
Imports System.Net

Public Class PacketWriter
    Inherits BinaryWriter
    Public Sub New()

        MyBase.New(New MemoryStream())
    End Sub

    ''' <summary>
    ''' Empties the buffer, then writes a placeholder 2-byte length and the packet number. GetStream
    ''' later overwrites the placeholder, so every packet must start here.
    ''' </summary>
    Public Sub Init(ByVal PacketNumber As Short)

        Me.Clear()
        Write(Short.MinValue)

        Write(PacketNumber)

    End Sub

    Public Sub WriteByte(ByVal value As Byte)

        MyBase.Write(value)
    End Sub

    ''' <summary>
    ''' Spaces are removed first, so "00 1e" and "001e" both write {&amp;H00, &amp;H1E}. An odd
    ''' trailing digit is dropped, and non-hex text makes CByte throw.
    ''' </summary>
    Public Sub WriteHex(ByVal Text As String)
        Dim s As String = Text.Replace(" ", "")

        Dim l As Integer = Len(s) \ 2
        For i As Integer = 0 To l - 1
            Me.WriteByte(CByte("&H" + Mid(s, i * 2 + 1, 2)))
        Next
    End Sub

    ''' <summary>
    ''' Short, Integer and Long are written big-endian, while Byte and byte arrays go through the
    ''' base writer unchanged.
    ''' </summary>
    Public Overrides Sub Write(ByVal value As Short)
        MyBase.Write(IPAddress.HostToNetworkOrder(value))
    End Sub

    Public Overrides Sub Write(ByVal value As Integer)
        MyBase.Write(IPAddress.HostToNetworkOrder(value))
    End Sub

    Public Overrides Sub Write(ByVal value As Long)
        MyBase.Write(IPAddress.HostToNetworkOrder(value))
    End Sub


    Public Sub WriteShort(ByVal value As Short)
        Write(value)
    End Sub

    Public Sub WriteLong(ByVal value As Long)
        Write(value)
    End Sub

    Public Function WB(ByVal value As Byte) As PacketWriter
        MyBase.Write(value)
        Return Me
    End Function
    Public Function WW(ByVal value As Short) As PacketWriter
        Write(value)
        Return Me
    End Function
    Public Function WD(ByVal value As Integer) As PacketWriter
        Write(value)
        Return Me
    End Function
    Public Function WQ(ByVal value As Long) As PacketWriter
        Write(value)
        Return Me
    End Function
    ''' <summary>
    ''' The array is prefixed with its length as one byte, so more than 255 elements raises an
    ''' overflow on that conversion.
    ''' </summary>
    Public Function WAW(ByVal value() As Int16) As PacketWriter
        WB(value.Length)
        For i As Integer = 0 To value.Length - 1
            WW(value(i))
        Next
        Return Me
    End Function
    Public Function WAD(ByVal value() As Integer) As PacketWriter
        WB(value.Length)
        For i As Integer = 0 To value.Length - 1
            WD(value(i))
        Next
        Return Me
    End Function

    Public Function WAQ(ByVal value() As Int64) As PacketWriter
        WB(value.Length)
        For i As Integer = 0 To value.Length - 1
            WQ(value(i))
        Next
        Return Me
    End Function
    ''' <summary>
    ''' Integer elements are widened and each is written as 8 bytes.
    ''' </summary>
    Public Function WAQ(ByVal value() As Integer) As PacketWriter
        WB(value.Length)
        For i As Integer = 0 To value.Length - 1
            WQ(value(i))
        Next
        Return Me
    End Function

    ''' <summary>
    ''' The prefix counts encoded bytes, not characters, so the UTF-8 form is limited to 255 bytes.
    ''' </summary>
    Public Sub WriteTSTR(ByVal Text As String)
        Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(Text)
        WB(CByte(b.Length))
        MyBase.Write(b)
    End Sub

    ''' <summary>
    ''' The NUL is counted in the length byte, so "ab" writes {&amp;H03, &amp;H61, &amp;H62,
    ''' &amp;H00}.
    ''' </summary>
    Public Sub WriteTZSTR(ByVal Text As String)
        WriteTSTR(Text + vbNullChar)
    End Sub

    ''' <summary>
    ''' Copies the whole buffer; before GetStream is called, the first two bytes still hold the
    ''' placeholder.
    ''' </summary>
    Public Function ToArray() As Byte()
        Return CType(MyBase.BaseStream, System.IO.MemoryStream).ToArray
    End Function

    Public Function GetStream() As MemoryStream
        'Now we know the length of the packet, so write it to the beginning
        MyBase.Seek(0, SeekOrigin.Begin)
        ' The length excludes its own two bytes: after Init and one WD the buffer is 8 bytes, so 6
        ' is written.
        Me.Write(CShort(MyBase.BaseStream.Length - 2))
        MyBase.Seek(0, SeekOrigin.End)

        Return MyBase.BaseStream
    End Function

    Public Sub Clear()
        MyBase.BaseStream.SetLength(0)
    End Sub

End Class
