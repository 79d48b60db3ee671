' Value body for an Integer, written and read with ByBlock's integer routines. GetValue and
' ResolveValue return the stored Value through CInt, and the map argument goes unused.
Imports System.IO
Public Class IntegerValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Integer)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Integer
        Return CInt(Value)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteInteger(stream, CInt(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = ByBlock.ReadInteger(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
