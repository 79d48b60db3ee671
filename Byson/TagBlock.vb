Imports System.IO

''' <summary>
''' One block: an integer tag number, optionally followed by a ValueBlock. Negative numbers are
''' markers. Non-negative numbers are section numbers in the header and pooled field-name indexes in
''' the body.
''' </summary>
Public Class TagBlock
	Inherits ByBlock

	''' <summary>
	''' The markers are negative so they never clash with list positions.
	''' </summary>
	Private Const TAG_HEAD As Integer = -1
	Private Const TAG_TAIL As Integer = -2
	Private Const TAG_EOF As Integer = -3

	Private _no As Integer
	Private _value As ValueBlock

	Private Sub New(no As Integer, value As Object)
		_no = no
		_value = New ValueBlock(value)
	End Sub

	''' <summary>
	''' Used for tail, EOF and empty tags, which carry no value.
	''' </summary>
	Private Sub New(no As Integer)
		_no = no
		_value = Nothing
	End Sub

	Public ReadOnly Property TagNo() As Integer
		Get
			Return _no
		End Get
	End Property

	Public ReadOnly Property Value() As ValueBlock
		Get
			Return _value
		End Get
	End Property

	Public Shared Function CreateHeadTag(instanceIndex As Integer) As TagBlock
		Return New TagBlock(TAG_HEAD, instanceIndex)
	End Function

	Public Shared Function CreateTailTag() As TagBlock
		Return New TagBlock(TAG_TAIL)
	End Function

	Public Shared Function CreateEofTag() As TagBlock
		Return New TagBlock(TAG_EOF)
	End Function

	''' <summary>
	''' Returns Object, so callers cast the result to ByBlock or TagBlock.
	''' </summary>
	Public Shared Function CreateTag(no As Integer, value As Object) As Object
		Return New TagBlock(no, value)
	End Function

	''' <summary>
	''' A placeholder for Read, which overwrites both the number and the value.
	''' </summary>
	Public Shared Function CreateEmptyTag() As Object
		Return New TagBlock(0)
	End Function

	Public Function IsHeadTag() As Boolean
		Return (TagNo = TAG_HEAD)
	End Function

	Public Function IsTailTag() As Boolean
		Return (TagNo = TAG_TAIL)
	End Function

	Public Function IsEofTag() As Boolean
		Return (TagNo = TAG_EOF)
	End Function

	''' <summary>
	''' Tail and EOF tags write only their number. Head tags also write their instance index.
	''' </summary>
	Public Overrides Sub Write(stream As Stream, map As BysonMap)
		ByBlock.WriteInteger(stream, TagNo)
		If Not IsNothing(Value) Then
			Value.Write(stream, map)
		End If
	End Sub

	''' <summary>
	''' Must mirror Write: only tail and EOF numbers are read without a following value.
	''' </summary>
	Public Overrides Sub Read(stream As Stream, map As BysonMap)
		_no = ByBlock.ReadInteger(stream)
		If _no <> TAG_TAIL AndAlso _no <> TAG_EOF Then
			_value = New ValueBlock()
			_value.Read(stream, map)
		Else
			_value = Nothing
		End If
	End Sub

	''' <summary>
	''' With no value, the set is returned unchanged.
	''' </summary>
	Public Overrides Function CollectReferenceObject(map As HashSet(Of Object)) As Object
		If Not IsNothing(Value) Then
			Return Value.CollectReferenceObject(map)
		End If
		Return map
	End Function

	''' <summary>
	''' Gives Nothing for tags without a value, such as tail and EOF.
	''' </summary>
	Public Overrides Function ResolveValue() As Object
		Dim result As Object = Nothing
		If Not IsNothing(Value) Then
			result = Value.ResolveValue()
		End If
		Return result
	End Function
End Class
