' Value body for a Short, written and read with ByBlock's short routines. GetValue and
' ResolveValue return the stored Value through CShort, and the map argument goes unused.
Imports System.IO
Public Class ShortValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Short)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Short
        Return CShort(Value)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteShort(stream, CShort(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = ByBlock.ReadShort(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
