''' <summary>
''' Stores a DateTime as its tick count in one long and rebuilds it with New DateTime(ticks). Kind
''' is not written, so a read value always has Kind Unspecified, and a Nothing value is written as 0
''' ticks.
''' </summary>
Public Class DateValueBody
    Inherits ValueBody
    Public Sub New(value As DateTime)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As DateTime
        Return CDate(Me.Value)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        Dim ticks As Long = If(Not IsNothing(Me.Value), GetValue().Ticks, 0)
        WriteLong(stream, ticks)
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Me.Value = New DateTime(ReadLong(stream))
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
