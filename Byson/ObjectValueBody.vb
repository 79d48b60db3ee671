' Value body for a reference to another object. Write stores only the instance index the map
' assigns, and Read turns that index back into an object through the map. CollectReferenceObject
' adds the referenced object to the shared set.
Imports System.Diagnostics
Imports System.IO
Public Class ObjectValueBody
    Inherits ValueBody
    Public Sub New(ByVal value As Object)
        MyBase.New(value)
    End Sub
    Public Function GetValue() As Object
        Return Value
    End Function
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        ' An unregistered instance only prints a debug marker, and its index is still written.
        If Not map.IsRegistedInstance(Value) Then
            Debug.Print(">>>>>>>>>>>>>>>>")
        End If
        ByBlock.WriteInteger(stream, map.ToInstanceIndex(Value))
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Value = map.ToObject(ByBlock.ReadInteger(stream))
    End Sub
#Region "ReferenceBody接口实现"
    Public Overrides Function CollectReferenceObject(ByVal map As System.Collections.Generic.HashSet(Of Object)) As Object
        If Not IsNothing(Value) Then
            map.Add(Value)
        End If
        Return map
    End Function
#End Region
    Public Overrides Function ResolveValue() As Object
        Return GetValue()
    End Function
End Class
