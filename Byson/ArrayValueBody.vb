''' <summary>
''' Stores a one-dimensional array as its runtime type plus one ValueBlock per element. Write emits
''' the type's class index from the BysonMap, then the count, then each element, and Read consumes
''' them in that same order and takes the type back from the map. ResolveValue rebuilds a typed
''' array by reflection: it fills a List of the element type and calls its ToArray.
''' </summary>
Public Class ArrayValueBody
    Inherits ValueBody
    Private _arrayType As Type = Nothing
    Public Sub New(o As Object)
        MyBase.New(ValueBody.ToBlocks(BysonMap.ToArray(o)))
        If Not IsNothing(o) Then
            ' The element blocks carry no array type, so it is kept here so that ResolveValue can
            ' rebuild Integer() rather than Object().
            Me._arrayType = o.GetType()
        End If
    End Sub
    Public ReadOnly Property ArrayType As Type
        Get
            Return Me._arrayType
        End Get
    End Property
    Public Function GetValue() As List(Of ValueBlock)
        Return CType(Me.Value, List(Of ValueBlock))
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        WriteInteger(stream, map.GetClassIndex(Me.ArrayType))
        WriteInteger(stream, GetValue().Count)
        For Each block As ValueBlock In GetValue()
            block.Write(stream, map)
        Next
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        GetValue().Clear()
        _arrayType = map.GetClass(ReadInteger(stream))
        Dim length As Integer = ReadInteger(stream)
        For i As Integer = 0 To length - 1 Step 1
            Dim block As New ValueBlock()
            block.Read(stream, map)
            GetValue().Add(block)
        Next
    End Sub
    Public Overrides Function CollectReferenceObject(map As HashSet(Of Object)) As Object
        For Each block As ValueBlock In GetValue()
            map = CType(block.CollectReferenceObject(map), System.Collections.Generic.HashSet(Of Object))
        Next
        Return map
    End Function
    Public Overrides Function ResolveValue() As Object
        Dim ret As Object = Nothing
        If Not IsNothing(_arrayType) Then
            ' GetElementType supplies the List's type argument: for an Integer() source this
            ' builds a List(Of Integer), whose ToArray yields Integer() again.
            Dim creator As Object = BysonMap.DynamicCreateGenericType(GetType(List(Of )), {_arrayType.GetElementType()})
            If Not IsNothing(creator) Then
                Dim AddMethod As Reflection.MethodInfo = creator.GetType().GetMethod("Add")
                If Not IsNothing(AddMethod) Then
                    For Each item As ValueBlock In GetValue()
                        AddMethod.Invoke(creator, {item.ResolveValue()})
                    Next
                End If
                ' If no Add method is found, ToArray still runs and returns an empty array of the
                ' element type.
                Dim ToArrayMethod As Reflection.MethodInfo = creator.GetType().GetMethod("ToArray")
                If Not IsNothing(ToArrayMethod) Then
                    ret = ToArrayMethod.Invoke(creator, {})
                End If
            End If
        End If
        ' Nothing when no array type is known.
        Return ret
    End Function
End Class
