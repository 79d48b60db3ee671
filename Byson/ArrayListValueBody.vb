''' <summary>
''' Wraps a non-generic ArrayList as a list of ValueBlock children, one per element, each classified
''' on its own. Write emits the count and then every child, Read rebuilds the children in that order
''' from the count, and ResolveValue turns each child back into an object in a new ArrayList, so
''' element order survives a round trip.
''' </summary>
Public Class ArrayListValueBody
    Inherits ValueBody
    Public Sub New(o As Collections.ArrayList)
        ' A Nothing list passes Nothing to ToBlocks, which returns an empty block list, so it is
        ' written as count 0 and resolves to an empty ArrayList.
        MyBase.New(ValueBody.ToBlocks(If(Not IsNothing(o), o.ToArray(), Nothing)))
    End Sub
    Public Function GetValue() As List(Of ValueBlock)
        Return CType(Me.Value, List(Of ValueBlock))
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        'length
        WriteInteger(stream, GetValue().Count)
        'list
        For Each block As ValueBlock In GetValue()
            block.Write(stream, map)
        Next
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        GetValue().Clear()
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
        Dim ret As New System.Collections.ArrayList()
        For Each block As ValueBlock In GetValue()
            ret.Add(block.ResolveValue())
        Next
        Return ret
    End Function
End Class
