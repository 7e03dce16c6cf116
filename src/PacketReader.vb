Imports System.IO
Imports System.Net

Public Class PacketReader
    Inherits BinaryReader
    Public Sub New(ByVal input As Stream)

        MyBase.New(input)
    End Sub

    Public Sub New(ByVal data() As Byte)

        MyBase.New(New MemoryStream(data))
    End Sub

    Public Sub New(ByVal data() As Byte, ByVal index As Integer, ByVal count As Integer)

        MyBase.New(New MemoryStream(data, index, count, False))
    End Sub

    ''' <summary>
    ''' Only the 16- and 32-bit reads are swapped from network big-endian order; other multi-byte
    ''' reads keep BinaryReader's little-endian order.
    ''' </summary>
    Public Overrides Function ReadInt16() As Short

        Return IPAddress.NetworkToHostOrder(MyBase.ReadInt16)
    End Function

    Public Overrides Function ReadInt32() As Integer

        Return IPAddress.NetworkToHostOrder(MyBase.ReadInt32)
    End Function

    ''' <summary>
    ''' Reads a one-byte length, then that many UTF-8 bytes, and drops trailing NULs such as the one
    ''' WriteTZSTR adds.
    ''' </summary>
    Public Function ReadTSTR() As String
        Dim b() As Byte = ReadBytes(ReadByte())
        Return System.Text.Encoding.UTF8.GetString(b).TrimEnd(vbNullChar)
    End Function
End Class
