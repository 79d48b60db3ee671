' Value body for a list-like collection. The constructor converts the source into a List of
' ValueBlock and keeps the source's runtime type. Write emits the type's class index, then the
' element count, then each block, and Read consumes them in that same order. ResolveValue builds a
' new instance of the recorded type and calls its Add method for each resolved element.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.IO
Public Class ListValueBody
    Inherits ValueBody
    Sub New(ByVal o As Object)
        ' MyBase.New must come first, so the conversion runs before o is null-checked, and
        ' _arrayType stays Nothing for a null source.
        MyBase.New(ValueBody.ToBlocks(BysonMap.ToArray(o)))
        If Not IsNothing(o) Then
            _arrayType = o.GetType()
        End If
    End Sub
    Private _arrayType As Type = Nothing
    Public ReadOnly Property ArrayType As Type
        Get
            Return _arrayType
        End Get
    End Property
    Public Function GetValue() As List(Of ValueBlock)
        Return CType(Value, List(Of ValueBlock))
    End Function
    Public Overrides Sub Write(ByVal stream As Stream, ByVal map As BysonMap)
        ' For example, a two-element list writes its class index, then 2, then both blocks.
        ByBlock.WriteInteger(stream, map.GetClassIndex(ArrayType))
        ByBlock.WriteInteger(stream, GetValue().Count)
        For Each b As ValueBlock In GetValue()
            b.Write(stream, map)
        Next
    End Sub
    Public Overrides Sub Read(ByVal stream As Stream, ByVal map As BysonMap)
        ' Blocks from construction are dropped first, so reading into a reused instance does not
        ' append to old elements.
        GetValue().Clear()
        _arrayType = map.GetClass(ByBlock.ReadInteger(stream))
        Dim c As Integer = ByBlock.ReadInteger(stream)
        For i As Integer = 0 To c - 1
            Dim b As New ValueBlock()
            b.Read(stream, map)
            GetValue().Add(b)
        Next
    End Sub
#Region "ReferenceBody接口实现"
    Public Overrides Function CollectReferenceObject(ByVal map As System.Collections.Generic.HashSet(Of Object)) As Object
        For Each b As ValueBlock In GetValue()
            ' The same set is threaded through every element, so referenced objects accumulate in
            ' one set.
            map = b.CollectReferenceObject(map)
        Next
        Return map
    End Function
#End Region
    Public Overrides Function ResolveValue() As Object
        Dim resultInstance As Object = Nothing
        If Not IsNothing(_arrayType) Then

            Dim instance As Object = BysonMap.CreateArray(_arrayType)
            If Not IsNothing(instance) Then
                ' If the type has no public Add method, the created instance is returned empty.
                Dim m As MethodInfo = _arrayType.GetMethod("Add")
                If Not IsNothing(m) Then
                    For Each block As ValueBlock In GetValue()
                        m.Invoke(instance, {block.ResolveValue})
                    Next
                End If
                resultInstance = instance
            End If
        End If
        Return resultInstance
    End Function
End Class
