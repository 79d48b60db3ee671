Imports System.IO
''' <summary>
''' Base of every block on the stream, and home of the shared readers and writers. Numbers are
''' written with BitConverter; each Read is the exact mirror of its Write.
''' </summary>
Public MustInherit Class ByBlock
    Public MustOverride Sub Write(stream As Stream, map As BysonMap)
    Public MustOverride Sub Read(stream As Stream, map As BysonMap)
    Public MustOverride Function ResolveValue() As Object
    ''' <summary>
    ''' Blocks that hold no reference leave the set unchanged and return it as given.
    ''' </summary>
    Public Overridable Function CollectReferenceObject(map As HashSet(Of Object)) As Object
        Return map
    End Function

    Public Shared Sub WriteByte(stream As Stream, bytes() As Byte)
        stream.Write(bytes, 0, bytes.Length)
    End Sub
    ''' <summary>
    ''' Reads up to count bytes; at the stream's end fewer come back.
    ''' </summary>
    Public Shared Function ReadByte(stream As Stream, count As Integer) As Byte()
        Dim bytes(count - 1) As Byte
        Dim total As Integer = 0
        While total < count
            Dim n As Integer = stream.Read(bytes, total, count - total)
            If n = 0 Then Exit While
            total += n
        End While
        Array.Resize(bytes, total)
        Return bytes
    End Function
    ''' <summary>
    ''' A stream that ends before count bytes throws.
    ''' </summary>
    Private Shared Function ReadFull(stream As Stream, count As Integer) As Byte()
        Dim bytes() As Byte = ReadByte(stream, count)
        If bytes.Length < count Then Throw New EndOfStreamException()
        Return bytes
    End Function

    Public Shared Sub WriteShort(stream As Stream, value As Short)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadShort(stream As Stream) As Short
        Return BitConverter.ToInt16(ReadFull(stream, 2), 0)
    End Function
    Public Shared Sub WriteInteger(stream As Stream, value As Integer)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadInteger(stream As Stream) As Integer
        Return BitConverter.ToInt32(ReadFull(stream, 4), 0)
    End Function
    Public Shared Sub WriteLong(stream As Stream, value As Long)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadLong(stream As Stream) As Long
        Return BitConverter.ToInt64(ReadFull(stream, 8), 0)
    End Function
    Public Shared Sub WriteSingle(stream As Stream, value As Single)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadSingle(stream As Stream) As Single
        Return BitConverter.ToSingle(ReadFull(stream, 4), 0)
    End Function
    Public Shared Sub WriteDouble(stream As Stream, value As Double)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadDouble(stream As Stream) As Double
        Return BitConverter.ToDouble(ReadFull(stream, 8), 0)
    End Function
    Public Shared Sub WriteChar(stream As Stream, value As Char)
        WriteByte(stream, BitConverter.GetBytes(value))
    End Sub
    Public Shared Function ReadChar(stream As Stream) As Char
        Return BitConverter.ToChar(ReadFull(stream, 2), 0)
    End Function
    ''' <summary>
    ''' An Integer byte count, then the text in UTF-8. Nothing is written as "".
    ''' </summary>
    Public Shared Sub WriteString(stream As Stream, value As String)
        Dim bytes() As Byte = Text.Encoding.UTF8.GetBytes(If(value, ""))
        WriteInteger(stream, bytes.Length)
        WriteByte(stream, bytes)
    End Sub
    Public Shared Function ReadString(stream As Stream) As String
        Return Text.Encoding.UTF8.GetString(ReadFull(stream, ReadInteger(stream)))
    End Function
End Class
