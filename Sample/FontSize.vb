' A size choice for a combo box, which keeps the point size in the Width of a SizeF and reads it
' back as an Integer.
Imports System.Runtime.Serialization

<DataContract()> Public Class FontSize
    Inherits Selection

    Public Sub New()
    End Sub

    Public Sub New(ByVal description As String, ByVal size As Integer)
        MyBase.New(description)
        ' Height stays 0. For example, 14 is stored as 14.0, and CInt gives back 14.
        _size.Width = size * 1.0
    End Sub

    <DataMember()> Private _size As SizeF
    Public ReadOnly Property Size() As Integer
        Get
            Return CInt(_size.Width)
        End Get
    End Property
End Class
