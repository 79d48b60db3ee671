' Stores a System.Drawing.Color as one 32-bit ARGB integer. Read rebuilds it with Color.FromArgb,
' so a named color such as Red comes back with the same ARGB value but no longer as a named color.
Imports System.Drawing

Public Class ColorValueBody
    Inherits ValueBody
    Public Sub New(value As Color)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Color
        Return CType(Me.Value, Color)
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteInteger(stream, GetValue().ToArgb())
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        Dim argb As Integer = ReadInteger(stream)
        Me.Value = Color.FromArgb(argb)
    End Sub
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
