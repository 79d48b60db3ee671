Imports System.IO
Public Class ExternalValueBody
    Inherits ValueBody
    Public Sub New(ByVal o As Object)
        MyBase.New(o)
    End Sub
    ''' <summary>
    ''' The layout is the type's full name, then whatever the listener writes. A null value is
    ''' written as an empty name with no payload.
    ''' </summary>
    Public Overrides Sub Write(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        If Not IsNothing(Value) AndAlso Not IsNothing(Value.GetType()) Then
            ByBlock.WriteString(stream, Value.GetType().FullName)
            ' Without a listener, only the name is written.
            If Not IsNothing(map.GetExternalBlockListener()) Then
                map.GetExternalBlockListener().Write(stream, map, Value)
            End If
        Else
            ByBlock.WriteString(stream, "")
        End If
    End Sub
    Public Overrides Sub Read(ByVal stream As System.IO.Stream, ByVal map As BysonMap)
        Dim typename As String = ByBlock.ReadString(stream)
        ' An empty name marks a null value, and without a listener only the name was written: in
        ' both cases Value is left as it is and nothing more is read.
        If Not IsNothing(typename) AndAlso typename.Length > 0 AndAlso Not IsNothing(map.GetExternalBlockListener()) Then
            Value = map.GetExternalBlockListener().Read(stream, map, typename)
        End If
    End Sub
#Region "ReferenceBody接口实现"
    ''' <summary>
    ''' External values add nothing to the reference set, which is returned unchanged.
    ''' </summary>
    Public Overrides Function CollectReferenceObject(ByVal map As System.Collections.Generic.HashSet(Of Object)) As Object
        Return map
    End Function
#End Region
    Public Overrides Function ResolveValue() As Object
        Return Value
    End Function
End Class
