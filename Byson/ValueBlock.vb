' Tags one value with a ValueType and holds the ValueBody subclass that serializes it. Building
' from an object classifies the object against the ValueInfomations table, then creates the
' matching body by reflection with the value as the constructor argument. Read instead reads the
' tag first, creates the body from it and lets the body read its own data. Write,
' CollectReferenceObject and ResolveValue all forward to the body, so a NullValue block writes
' only its short tag and resolves to Nothing.
Imports System.Drawing

Public Class ValueBlock
    Inherits ByBlock

    ''' <summary>
    ''' These numbers are written to the stream as shorts, so reordering or inserting members
    ''' changes how existing data is read. ExternalValue is pinned at 99.
    ''' </summary>
    Public Enum ValueType As Short
        NullValue
        ByteValue
        CharValue
        ShortValue
        IntegerValue
        LongValue
        SingleValue
        DoubleValue
        StringValue
        ObjectValue
        ListValue
        EnumValue
        DateValue
        BoolValue
        DictionaryValue
        PointValue
        ColorValue
        ArrayValue
        ArrayListValue
        ExternalValue = 99
    End Enum
    ''' <summary>
    ''' One table row holds the tag, the body class to instantiate, and the runtime type that
    ''' selects the tag, or Nothing when no direct type match applies.
    ''' </summary>
    Private Structure ValueInfomation
        Public type As ValueType
        Public body As Type
        Public typical As Type
        Public Sub New(type As ValueType, body As Type, typical As Type)
            Me.type = type
            Me.body = body
            Me.typical = typical
        End Sub
    End Structure
    ''' <summary>
    ''' ToType takes the first row whose typical type matches, so row order matters. Rows with no
    ''' typical type are never picked there: ArrayValue, ObjectValue and ExternalValue are reached
    ''' only through the fallback checks.
    ''' </summary>
    Private Shared ValueInfomations() As ValueInfomation = { _
        New ValueInfomation(ValueType.NullValue, Nothing, Nothing), _
        New ValueInfomation(ValueType.ByteValue, GetType(ByteValueBody), GetType(Byte)), _
        New ValueInfomation(ValueType.CharValue, GetType(CharValueBody), GetType(Char)), _
        New ValueInfomation(ValueType.ShortValue, GetType(ShortValueBody), GetType(Short)), _
        New ValueInfomation(ValueType.IntegerValue, GetType(IntegerValueBody), GetType(Integer)), _
        New ValueInfomation(ValueType.LongValue, GetType(LongValueBody), GetType(Long)), _
        New ValueInfomation(ValueType.SingleValue, GetType(SingleValueBody), GetType(Single)), _
        New ValueInfomation(ValueType.DoubleValue, GetType(DoubleValueBody), GetType(Double)), _
        New ValueInfomation(ValueType.StringValue, GetType(StringValueBody), GetType(String)), _
        New ValueInfomation(ValueType.ListValue, GetType(ListValueBody), GetType(List(Of ))), _
        New ValueInfomation(ValueType.EnumValue, GetType(EnumValueBody), GetType([Enum])), _
        New ValueInfomation(ValueType.DateValue, GetType(DateValueBody), GetType(DateTime)), _
        New ValueInfomation(ValueType.BoolValue, GetType(BoolValueBody), GetType(Boolean)), _
        New ValueInfomation(ValueType.DictionaryValue, GetType(DictionaryValueBody), GetType(Dictionary(Of ,))), _
        New ValueInfomation(ValueType.PointValue, GetType(PointValueBody), GetType(Point)), _
        New ValueInfomation(ValueType.ColorValue, GetType(ColorValueBody), GetType(Color)), _
        New ValueInfomation(ValueType.ArrayListValue, GetType(ArrayListValueBody), GetType(ArrayList)), _
        New ValueInfomation(ValueType.ArrayValue, GetType(ArrayValueBody), Nothing), _
        New ValueInfomation(ValueType.ObjectValue, GetType(ObjectValueBody), Nothing), _
        New ValueInfomation(ValueType.ExternalValue, GetType(ExternalValueBody), Nothing) _
    }
    ''' <summary>
    ''' Used before Read; the block has no body until Read creates one from the tag.
    ''' </summary>
    Sub New()
        Me._type = ValueType.NullValue
    End Sub
    Sub New(value As Object)
        Me._type = ValueBlock.ToType(value)
        Me._body = ValueBlock.CreateBody(Me._type, value)
    End Sub
    Private _body As ValueBody = Nothing
    Private _type As ValueType
    Public ReadOnly Property Type As ValueType
        Get
            Return Me._type
        End Get
    End Property
    Public ReadOnly Property Body As ValueBody
        Get
            Return Me._body
        End Get
    End Property
    ''' <summary>
    ''' Linear search by tag. NullValue has no body class, so it returns Nothing, and a tag with no
    ''' row does too; Write and Read then skip the body. Exceptions from the body constructor are
    ''' printed and rethrown.
    ''' </summary>
    Private Shared Function CreateBody(type As ValueType, value As Object) As Byson.ValueBody
        Dim ret As ValueBody = Nothing
        For Each info As ValueInfomation In ValueInfomations
            If info.type.Equals(type) Then
                If Not IsNothing(info.body) Then
                    Try
                        ret = CType(Activator.CreateInstance(info.body, value), ValueBody)
                    Catch e As Exception
                        Debug.Print(e.ToString())
                        Debug.Print(e.StackTrace)
                        Throw e
                    End Try
                End If
                Exit For
            End If
        Next
        Return ret
    End Function
    Private Shared Function ToType(value As Object) As ValueType
        Dim c As ValueType = ValueType.NullValue
        If Not IsNothing(value) Then
            Dim isbreak As Boolean = False
            Dim vtype As Type = value.GetType()
            For Each info As ValueInfomation In ValueInfomations
                ' Matches the exact type or a subclass: an enum's type derives from [Enum], so any
                ' enum value maps to EnumValue.
                If Not IsNothing(info.typical) AndAlso (vtype.IsSubclassOf(info.typical) OrElse vtype.Equals(info.typical)) Then
                    c = info.type
                    isbreak = True
                    Exit For
                End If
                ' Open generic rows such as List(Of ) are matched by closing them with the value's
                ' own type arguments: for a List(Of String) value this gives List(Of String), the
                ' same type. If the argument count differs, for example two Dictionary arguments
                ' tried on List(Of ), MakeGenericType throws and the catch moves on to the next
                ' row.
                If Not IsNothing(info.typical) AndAlso vtype.IsGenericType AndAlso info.typical.IsGenericType Then
                    Try
                        If vtype Is info.typical.MakeGenericType(vtype.GetGenericArguments()) Then
                            c = info.type
                            isbreak = True
                            Exit For
                        End If
                    Catch e As Exception
                        Debug.Print("")
                    End Try
                End If
            Next
            If Not isbreak Then
                ' Only rank-1 arrays become ArrayValue; multi-dimensional arrays fall through to
                ' the data-contract check.
                If vtype.IsArray AndAlso vtype.GetArrayRank() = 1 Then
                    c = ValueType.ArrayValue
                Else
                    ' Types that BysonMap reports as data-contract classes become ObjectValue;
                    ' anything else becomes ExternalValue.
                    If BysonMap.IsDataContractClass(vtype) Then
                        c = ValueType.ObjectValue
                    Else
                        Debug.Print(">>>>>>>>" + vtype.ToString())
                        c = ValueType.ExternalValue
                    End If
                End If
            End If
        End If
        Return c
    End Function
    Public Overrides Sub Write(stream As System.IO.Stream, map As BysonMap)
        'type
        WriteShort(stream, CShort(Type))
        'body
        If Not IsNothing(Body) Then
            Body.Write(stream, map)
        End If
    End Sub
    Public Overrides Sub Read(stream As System.IO.Stream, map As BysonMap)
        'type
        Me._type = CType(ReadShort(stream), ValueType)
        'body
        Me._body = CreateBody(Me._type, Nothing)
        If Not IsNothing(Body) Then
            Body.Read(stream, map)
        End If
    End Sub
    Public Overrides Function CollectReferenceObject(map As HashSet(Of Object)) As Object
        If Not IsNothing(Body) Then
            Return Body.CollectReferenceObject(map)
        End If
        ' A bodyless block hands the set back unchanged.
        Return map
    End Function
    Public Overrides Function ResolveValue() As Object
        Dim ret As Object = Nothing
        If Not IsNothing(Body) Then
            ret = Body.ResolveValue()
        End If
        Return ret
    End Function
End Class
