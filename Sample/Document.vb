' Holds the notes as a serializable list, and List returns that live list, so callers' additions
' change the saved document.
Imports System.Runtime.Serialization

<DataContract()> Public Class Document
    Public Sub New()
    End Sub

    <DataMember()> Private _texts As New List(Of Text)
    Public ReadOnly Property List() As List(Of Text)
        Get
            Return _texts
        End Get
    End Property
End Class
