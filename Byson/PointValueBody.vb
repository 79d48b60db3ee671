' Value body for a System.Drawing.Point stored as two integers, X then Y. Read consumes them in
' that order and builds a new Point, so the point (3, -4) is written as 3 then -4.
Imports System.Drawing
Imports System.IO
Public Class PointValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Point)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Point
        Return CType(Value, Point)
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ByBlock.WriteInteger(stream, GetValue.X)
        ByBlock.WriteInteger(stream, GetValue.Y)
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Dim x As Integer = ByBlock.ReadInteger(stream)
        Dim y As Integer = ByBlock.ReadInteger(stream)
        Value = New Point(x, y)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
