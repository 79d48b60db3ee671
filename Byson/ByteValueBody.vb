''' <summary>
''' Holds one Byte as a one-byte payload: Write emits it, Read replaces it only when a full byte
''' arrives, and ResolveValue returns it unchanged.
''' </summary>
Public Class ByteValueBody
    Inherits ValueBody
    Private Const BUFFSIZE As Integer = 1
    Public Sub New(value As Byte)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Byte
        Return CByte(Me.Value)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        ' If Value is Nothing, CByte turns it into 0, so a zero byte is written.
        WriteByte(stream, {CByte(Me.Value)})
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        ' If fewer than BUFFSIZE bytes come back, Value is left as it was constructed.
        Dim b() As Byte = ReadByte(stream, BUFFSIZE)
        ' A short read leaves the earlier value in place.
        If b.Length >= BUFFSIZE Then
            Me.Value = b(0)
        End If
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
