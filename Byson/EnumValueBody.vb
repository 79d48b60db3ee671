Public Class EnumValueBody
    Inherits ValueBody
    ''' <summary>
    ''' Only the number is stored, not the enum type. ResolveValue returns a plain Integer, which
    ''' the caller must convert back to the enum. The parameter is [Enum], so any enum value binds
    ''' to it when the body is built by reflection.
    ''' </summary>
    Public Sub New(value As [Enum])
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Integer
        Return CType(Me.Value, Integer)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteInteger(stream, CInt(Me.Value))
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Me.Value = ReadInteger(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
