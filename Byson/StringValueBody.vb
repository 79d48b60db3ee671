' Value body for a String, written and read with ByBlock's string routines. GetValue and
' ResolveValue return the stored Value through CStr, and the map argument goes unused.
Imports System.IO
Public Class StringValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As String)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As String
        Return CStr(Value)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteString(stream, CStr(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = ByBlock.ReadString(stream)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
