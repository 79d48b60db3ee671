' Value body for a Long, written and read with ByBlock's long routines. GetValue and ResolveValue
' return the stored Value through CLng, and the map argument goes unused.
Imports System.IO
Public Class LongValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Long)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Long
        Return CLng(Value)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteLong(stream, CLng(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = ByBlock.ReadLong(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
