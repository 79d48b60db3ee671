''' <summary>
''' Holds a single Char that is passed through the inherited WriteChar and ReadChar helpers and
''' returned unchanged by ResolveValue, so its stream width comes from those helpers.
''' </summary>
Public Class CharValueBody
    Inherits ValueBody
    Public Sub New(value As Char)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Char
        Return CChar(Me.Value)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteChar(stream, CChar(Me.Value))
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Me.Value = ReadChar(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
