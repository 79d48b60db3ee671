''' <summary>
''' Base of every typed body. It keeps the payload in one untyped Value that subclasses cast in
''' GetValue and replace in Read. The shared helpers turn dictionaries and object arrays into
''' ValueBlock children, which is how container bodies recurse into nested values.
''' </summary>
Public MustInherit Class ValueBody
    Inherits ByBlock

    Private _value As Object
    Protected Sub New(value As Object)
        Me._value = value
    End Sub
    Protected Property Value As Object
        Get
            Return Me._value
        End Get
        Set(value As Object)
            Me._value = value
        End Set
    End Property

#Region "Utility"
    Public Class Pair
        Public key As ValueBlock
        Public value As ValueBlock
    End Class
    ''' <summary>
    ''' Keys and Values are enumerated separately and joined by index, which relies on both listing
    ''' entries in the same order, as Dictionary(Of K, V) does.
    ''' </summary>
    Protected Shared Function ToPairs(dic As Object) As List(Of Pair)
        Dim pairs As New List(Of Pair)
        If Not IsNothing(dic) Then
            Dim dicType As Type = dic.GetType()
            Dim keysProperty As System.Reflection.PropertyInfo = dicType.GetProperty("Keys")
            Dim keysList = New List(Of ValueBlock)
            For Each item In CType(keysProperty.GetValue(dic, Nothing), System.Collections.IEnumerable)
                keysList.Add(New ValueBlock(item))
            Next
            Dim valuesProperty As System.Reflection.PropertyInfo = dicType.GetProperty("Values")
            Dim valuesList = New List(Of ValueBlock)
            For Each item In CType(valuesProperty.GetValue(dic, Nothing), System.Collections.IEnumerable)
                valuesList.Add(New ValueBlock(item))
            Next
            For i As Integer = 0 To keysList.Count - 1 Step 1
                Dim pair As New Pair()
                pair.key = keysList(i)
                pair.value = valuesList(i)
                pairs.Add(pair)
            Next
        End If
        Return pairs
    End Function
    ''' <summary>
    ''' Each element gets its own ValueBlock and is classified separately. A Nothing array gives an
    ''' empty list, and a Nothing element becomes a NullValue block.
    ''' </summary>
    Protected Shared Function ToBlocks(array() As Object) As List(Of ValueBlock)
        Dim blocks As New List(Of ValueBlock)
        If Not IsNothing(array) Then
            For Each item As Object In array
                blocks.Add(New ValueBlock(item))
            Next
        End If
        Return blocks
    End Function
#End Region

End Class
