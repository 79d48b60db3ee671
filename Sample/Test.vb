' A serialization sample with no behavior. It declares one data-contract field per value kind for
' each of thirteen kinds: Byte, Char, Short, Integer, Long, Single, Double, String, TSEnum,
' DateTime, Boolean, Point and Color. Each kind appears as a single value, an array, a generic
' List, a String-keyed Dictionary and an untyped ArrayList. Every field is private and reached
' only through serialization, since the class exposes no members. Nothing fills the fields, so a
' new instance carries only defaults.
Imports System.Runtime.Serialization
Imports Byson

<DataContract()> _
Public Class Test

#Region "Members"

    ''' <summary>
    ''' Value fields start at their defaults: numbers zero, False, Point (0,0), Color.Empty and
    ''' TSEnum.Ts1. Only _string starts as Nothing.
    ''' </summary>
    <DataMember()> Private _byte As Byte
    <DataMember()> Private _char As Char
    <DataMember()> Private _short As Short
    <DataMember()> Private _int As Integer
    <DataMember()> Private _long As Long
    <DataMember()> Private _single As Single
    <DataMember()> Private _double As Double
    <DataMember()> Private _string As String
    <DataMember()> Private _enum As TSEnum
    <DataMember()> Private _date As DateTime
    <DataMember()> Private _bool As Boolean
    <DataMember()> Private _point As Point
    <DataMember()> Private _color As Color

    ''' <summary>
    ''' Every array stays Nothing until it is assigned, so a fresh instance serializes null arrays
    ''' rather than empty ones.
    ''' </summary>
    <DataMember()> Private _arrayByte As Byte()
    <DataMember()> Private _arrayChar As Char()
    <DataMember()> Private _arrayShort As Short()
    <DataMember()> Private _arrayInteger As Integer()
    <DataMember()> Private _arrayLong As Long()
    <DataMember()> Private _arraySingle As Single()
    <DataMember()> Private _arrayDouble As Double()
    <DataMember()> Private _arrayString As String()
    <DataMember()> Private _arrayEnum As TSEnum()
    <DataMember()> Private _arrayDate As DateTime()
    <DataMember()> Private _arrayBool As Boolean()
    <DataMember()> Private _arrayPoint As Point()
    <DataMember()> Private _arrayColor As Color()

    ''' <summary>
    ''' Like the arrays, the lists are not created by the constructor and start as Nothing.
    ''' </summary>
    <DataMember()> Private _byteList As List(Of Byte)
    <DataMember()> Private _charList As List(Of Char)
    <DataMember()> Private _shortList As List(Of Short)
    <DataMember()> Private _integerList As List(Of Integer)
    <DataMember()> Private _longList As List(Of Long)
    <DataMember()> Private _singleList As List(Of Single)
    <DataMember()> Private _doubleList As List(Of Double)
    <DataMember()> Private _stringList As List(Of String)
    <DataMember()> Private _enumList As List(Of TSEnum)
    <DataMember()> Private _dateList As List(Of DateTime)
    <DataMember()> Private _boolList As List(Of Boolean)
    <DataMember()> Private _pointList As List(Of Point)
    <DataMember()> Private _colorList As List(Of Color)

    ''' <summary>
    ''' All dictionaries use String keys, so only the value type varies from field to field.
    ''' </summary>
    <DataMember()> Private _byteDictionary As Dictionary(Of String, Byte)
    <DataMember()> Private _charDictionary As Dictionary(Of String, Char)
    <DataMember()> Private _shortDictionary As Dictionary(Of String, Short)
    <DataMember()> Private _integerDictionary As Dictionary(Of String, Integer)
    <DataMember()> Private _longDictionary As Dictionary(Of String, Long)
    <DataMember()> Private _singleDictionary As Dictionary(Of String, Single)
    <DataMember()> Private _doubleDictionary As Dictionary(Of String, Double)
    <DataMember()> Private _stringDictionary As Dictionary(Of String, String)
    <DataMember()> Private _enumDictionary As Dictionary(Of String, TSEnum)
    <DataMember()> Private _dateDictionary As Dictionary(Of String, DateTime)
    <DataMember()> Private _boolDictionary As Dictionary(Of String, Boolean)
    <DataMember()> Private _pointDictionary As Dictionary(Of String, Point)
    <DataMember()> Private _colorDictionary As Dictionary(Of String, Color)

    ''' <summary>
    ''' ArrayList carries no element type. The suffix of each name is the only hint of what it
    ''' should hold, and nothing stops mixed element types.
    ''' </summary>
    <DataMember()> Private _arrayListByte As ArrayList
    <DataMember()> Private _arrayListChar As ArrayList
    <DataMember()> Private _arrayListShort As ArrayList
    <DataMember()> Private _arrayListInteger As ArrayList
    <DataMember()> Private _arrayListLong As ArrayList
    <DataMember()> Private _arrayListSingle As ArrayList
    <DataMember()> Private _arrayListDouble As ArrayList
    <DataMember()> Private _arrayListString As ArrayList
    <DataMember()> Private _arrayListEnum As ArrayList
    <DataMember()> Private _arrayListDate As ArrayList
    <DataMember()> Private _arrayListBoolean As ArrayList
    <DataMember()> Private _arrayListPoint As ArrayList
    <DataMember()> Private _arrayListColor As ArrayList

#End Region

#Region "Enums"

    ''' <summary>
    ''' Ts1 is the only member and has the value 0, so the default value of any TSEnum field is Ts1.
    ''' </summary>
    Public Enum TSEnum
        Ts1
    End Enum

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Left empty, so every reference field stays Nothing and every value field stays at its
    ''' default.
    ''' </summary>
    Public Sub New()

    End Sub

#End Region

End Class
