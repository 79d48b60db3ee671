' Value body for a Single, written and read with ByBlock's single routines. GetValue and
' ResolveValue return the stored Value through CSng, and the map argument goes unused.
Imports System.IO
Public Class SingleValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Single)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Single
        Return CSng(Value)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteSingle(stream, CSng(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = ByBlock.ReadSingle(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
