' The base for combo box choices. ToString returns the description, so the boxes show "Small" or
' "Red". The parameterless constructor leaves the description as Nothing.
Imports System.Runtime.Serialization

<DataContract()> Public MustInherit Class Selection
    Public Sub New()
    End Sub

    Public Sub New(ByVal description As String)
        _description = description
    End Sub

    <DataMember()> Private _description As String
    Public Overrides Function ToString() As String
        Return _description
    End Function
End Class
