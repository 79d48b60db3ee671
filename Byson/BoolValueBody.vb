''' <summary>
''' Stores a Boolean as a short: Write emits 1 for True and 0 for False, and Read treats any nonzero
''' short as True, so a stored 2 also reads back as True.
''' </summary>
Public Class BoolValueBody
    Inherits ValueBody
    Public Sub New(value As Boolean)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Boolean
        Return CBool(Me.Value)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteShort(stream, CShort(If(GetValue(), 1, 0)))
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Me.Value = (ReadShort(stream) <> 0)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
