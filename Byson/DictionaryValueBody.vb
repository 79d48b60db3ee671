''' <summary>
''' Serializes a dictionary as its runtime type and a list of key/value ValueBlock pairs. Write
''' emits the type's class index, the count, all keys, then all values. Read reads those sections
''' back in the same order and pairs the i-th key with the i-th value, so both loops must walk the
''' list in the same order. ResolveValue creates the recorded type with its parameterless
''' constructor and calls its Add method once per pair by reflection.
''' </summary>
Public Class DictionaryValueBody
    Inherits ValueBody
    Private _dictionaryType As Type = Nothing
    Sub New(o As Object)
        ' ToPairs reads the Keys and Values properties by reflection. A Nothing dictionary gives
        ' no pairs and no recorded type.
        MyBase.New(ValueBody.ToPairs(o))
        If Not IsNothing(o) Then
            Me._dictionaryType = o.GetType()
        End If
    End Sub
    Public ReadOnly Property DictionaryType As Type
        Get
            Return Me._dictionaryType
        End Get
    End Property
    Public Function GetValue() As List(Of Pair)
        Return CType(Me.Value, List(Of Pair))
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        'type
        WriteInteger(stream, map.GetClassIndex(Me.DictionaryType))
        'length
        WriteInteger(stream, GetValue().Count)
        'keylist
        For Each pair As Pair In GetValue()
            pair.key.Write(stream, map)
        Next
        'valuelist
        For Each pair As Pair In GetValue()
            pair.value.Write(stream, map)
        Next
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        GetValue().Clear()
        'type
        Me._dictionaryType = map.GetClass(ReadInteger(stream))
        'keylist
        Dim keyslist As New List(Of ValueBlock)
        Dim length As Integer = ReadInteger(stream)
        For i As Integer = 0 To length - 1 Step 1
            Dim block As New ValueBlock()
            block.Read(stream, map)
            keyslist.Add(block)
        Next
        'valuelist
        Dim valueslist As New List(Of ValueBlock)
        ' The value section has no count of its own and reuses the key count. Writing keys and
        ' values from the same pair list keeps the two counts equal.
        For i As Integer = 0 To length - 1 Step 1
            Dim block As New ValueBlock()
            block.Read(stream, map)
            valueslist.Add(block)
        Next
        For i As Integer = 0 To keyslist.Count - 1 Step 1
            Dim pair As New Pair()
            pair.key = keyslist(i)
            pair.value = valueslist(i)
            GetValue().Add(pair)
        Next
    End Sub
    Public Overrides Function CollectReferenceObject(map As HashSet(Of Object)) As Object
        For Each pair As Pair In GetValue()
            map = CType(pair.key.CollectReferenceObject(map), System.Collections.Generic.HashSet(Of Object))
            map = CType(pair.value.CollectReferenceObject(map), System.Collections.Generic.HashSet(Of Object))
        Next
        Return map
    End Function
    Public Overrides Function ResolveValue() As Object
        Dim ret As Object = Nothing
        If Not IsNothing(_dictionaryType) Then
            Dim creator As Object = Activator.CreateInstance(_dictionaryType)
            If Not IsNothing(creator) Then
                ' The method is looked up by name only, so a type with several public Add
                ' overloads makes GetMethod throw AmbiguousMatchException.
                Dim AddMethod As System.Reflection.MethodInfo = _dictionaryType.GetMethod("Add")
                If Not IsNothing(AddMethod) Then
                    For Each kvp As Pair In GetValue()
                        AddMethod.Invoke(creator, {kvp.key.ResolveValue(), kvp.value.ResolveValue()})
                    Next
                End If
                ' If no Add method exists, the new instance is still returned, empty.
                ret = creator
            End If
        End If
        Return ret
    End Function
End Class
