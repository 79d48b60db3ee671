''' <summary>
''' Holds a Double that is written and read with the inherited WriteDouble and ReadDouble helpers
''' and returned unchanged by ResolveValue, so its stream width and byte order come from those
''' helpers.
''' </summary>
Public Class DoubleValueBody
    Inherits ValueBody
    Public Sub New(value As Double)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Double
        Return CDbl(Me.Value)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteDouble(stream, CDbl(Me.Value))
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Me.Value = ReadDouble(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
