' Extends the Byson storage base to handle SizeF values, storing each one as two singles (Width,
' then Height) and rebuilding it from them.
Imports Byson
Imports System.IO
Imports System.Reflection
Public Class MyStorage : Inherits Byson.BysonStorage

    Public Sub New()
        MyBase.New(777777777, Assembly.GetExecutingAssembly())
    End Sub

    Protected Overrides Sub ExternalWrite(stream As System.IO.Stream, map As BysonMap, o As Object)
        ' The exact type is compared, so anything other than a SizeF writes nothing here.
        If o.GetType().Equals(GetType(SizeF)) Then
            ByBlock.WriteSingle(stream, DirectCast(o, SizeF).Width)
            ByBlock.WriteSingle(stream, DirectCast(o, SizeF).Height)
        End If
    End Sub

    Protected Overrides Function ExternalRead(stream As System.IO.Stream, map As BysonMap, typename As String) As Object
        Dim o As Object = Nothing

        ' Reads must follow the order ExternalWrite used; any other type name returns Nothing.
        If typename.Equals(GetType(SizeF).FullName) Then
            Dim size As New SizeF()
            size.Width = ByBlock.ReadSingle(stream)
            size.Height = ByBlock.ReadSingle(stream)
            o = size
        End If

        Return o
    End Function

End Class
