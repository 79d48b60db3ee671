' A color choice for a combo box: the base description is what the box shows, and Color is what a
' new note takes.
Imports System.Runtime.Serialization

<DataContract()> Public Class FontColor
    Inherits Selection

    Public Sub New()
    End Sub

    Public Sub New(ByVal description As String, ByVal color As Color)
        MyBase.New(description)
        _color = color
    End Sub

    <DataMember()> Private _color As Color
    Public ReadOnly Property Color() As Color
        Get
            Return _color
        End Get
    End Property
End Class
