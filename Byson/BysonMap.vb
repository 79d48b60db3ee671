Imports System.Collections
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Drawing.Color
Imports System.Drawing.Point
Imports System.Runtime.CompilerServices
Imports System.ComponentModel
Imports System.Runtime.Serialization
Imports System.Reflection

''' <summary>
''' Turns a graph of DataContract objects into a stream of tag blocks and back. It keeps per-run
''' tables of classes, instances and field names, and refers to each by its position in these
''' tables. Write and Read both reset the tables first, so a map can be reused for several runs.
''' </summary>
Public Class BysonMap

#Region "Data Type"

	''' <summary>
	''' Fields holds the DataMember fields of the type and of each base type, most-derived level
	''' first. FieldMap maps each trimmed field name to its position in Fields.
	''' </summary>
	Public Class ClassInformation
		Public Name As String
		Public ClassType As Type
		Public Fields() As FieldInfo
		Public FieldMap As New Dictionary(Of String, Integer)
	End Class

	''' <summary>
	''' ClassIndex is a position in _classArray.
	''' </summary>
	Public Class InstanceInformation
		Public ClassIndex As Integer
		Public Instance As Object
	End Class

#End Region

	''' <summary>
	''' -1 marks "no object" or "no class" in index-based calls, and is also the value carried by
	''' the header's head tag.
	''' </summary>
	Public Shared INVALID_INDEX As Integer = -1
	Public Shared INVALID_ID As Long = -1

#Region "Construct"

	Private ReadOnly _asm As Assembly
	Private _externalListener As ExternalBlockListener = Nothing

	Private ReadOnly _classArray As New List(Of ClassInformation)
	''' <summary>
	''' _instanceArray and _instanceIndexMap are kept in step as a two-way index: position to
	''' instance, and instance to position. The map uses the default Equals/GetHashCode, so
	''' instances that compare equal share one index.
	''' </summary>
	Private ReadOnly _instanceArray As New List(Of InstanceInformation)					 ' double index
																						 ' fieldArray  = classArray.fields
	Private _fieldNameArray As New List(Of String)
	Private ReadOnly _classIndexMap As New Dictionary(Of String, Integer)
	Private ReadOnly _instanceIndexMap As New Dictionary(Of Object, Integer)
	Private ReadOnly _fieldNameIndexMap As New Dictionary(Of String, Integer)


	''' <summary>
	''' The assembly is the second place NameToType searches for a class name.
	''' </summary>
	Public Sub New(asm As Assembly)
		_asm = asm
	End Sub

	Public Sub SetExternalBlockListener(listener As ExternalBlockListener)
		_externalListener = listener
	End Sub

	Public Function GetExternalBlockListener() As ExternalBlockListener
		Return _externalListener
	End Function

	Public Function GetInstances() As Dictionary(Of Object, Integer).KeyCollection
		Return _instanceIndexMap.Keys
	End Function

	''' <summary>
	''' Nothing maps to INVALID_INDEX. Any other object is registered if it is new, so this call can
	''' grow the instance table.
	''' </summary>
	Public Function ToInstanceIndex(o As Object) As Integer
		Dim index As Integer = INVALID_INDEX
		If (Not IsNothing(o)) Then index = GetInstanceIndex(o)
		Return index
	End Function

	''' <summary>
	''' INVALID_INDEX gives Nothing. An index outside the table is printed and rethrown.
	''' </summary>
	Public Function ToObject(index As Integer) As Object
		Dim o As Object = Nothing
		If (index <> INVALID_INDEX) Then
			Try
				o = _instanceArray(index).Instance
			Catch e As Exception
				Debug.Print(">>" & e.StackTrace)
				Throw e
			End Try
		End If
		Return o
	End Function

#End Region

#Region "Class Section"

	Private Function CreateClassInformation(t As Type) As ClassInformation
		Dim ci As New ClassInformation
		ci.Name = t.FullName
		ci.ClassType = t
		ci.Fields = GetFieldInformations(t, ci.FieldMap)
		Return ci
	End Function

	''' <summary>
	''' Walks from t up the base chain, stopping before Object, and takes only fields, not
	''' properties, that carry DataMemberAttribute. DeclaredOnly keeps each level to its own
	''' members. For example, if B inherits A, B declares x and A declares y, the result is {x, y}
	''' with FieldMap {x:0, y:1}. A base field whose trimmed name repeats a derived one makes
	''' FieldMap.Add throw. A Nothing type gives an empty array.
	''' </summary>
	Private Function GetFieldInformations(t As Type, fieldMap As Dictionary(Of String, Integer)) As FieldInfo()
		Dim fieldList As New List(Of FieldInfo)
		Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.DeclaredOnly
		While (Not IsNothing(t) AndAlso (Not t.Equals(GetType(Object))))
			For Each m As MemberInfo In t.GetMembers(flags)
				For Each a As [Attribute] In m.GetCustomAttributes(False)
					Dim dma As DataMemberAttribute = TryCast(a, System.Runtime.Serialization.DataMemberAttribute)
					If Not IsNothing(dma) Then
						If TypeOf m Is FieldInfo Then
							Dim fi As FieldInfo = TryCast(m, FieldInfo)
							fieldList.Add(fi)
							fieldMap.Add(Trim(fi.Name), fieldList.Count - 1)
						End If
					End If
				Next
			Next
			t = t.BaseType
		End While
		Return fieldList.ToArray()
	End Function

	''' <summary>
	''' Classes are keyed by FullName and appended on first sight, so indices follow the order of
	''' first registration. Any type is accepted, including types of plain field values.
	''' </summary>
	Public Function GetClassIndex(t As Type) As Integer
		Dim index As Integer = INVALID_INDEX
		Dim name As String = t.FullName

		If (Not _classIndexMap.ContainsKey(name)) Then			   ' for class maybe is not serializtion
			Dim ci As ClassInformation = CreateClassInformation(t)
			_classArray.Add(ci)
			index = _classArray.Count - 1
			_classIndexMap.Add(name, index)
		Else
			_classIndexMap.TryGetValue(name, index)
		End If

		Return index
	End Function

	Private Function GetClassInformation(index As Integer) As ClassInformation
		Try
			Return _classArray(index)
		Catch e As Exception
			Debug.Print("" & e.StackTrace)
			Throw e
		End Try
	End Function

	Public Function [GetClass](index As Integer) As Type
		Dim t As Type = Nothing
		If (index <> INVALID_INDEX) Then t = GetClassInformation(index).ClassType
		Return t
	End Function

#End Region

#Region "Instance Section"

	''' <summary>
	''' Registers the object's class as a side effect, so every registered instance has a valid
	''' ClassIndex.
	''' </summary>
	Private Function CreateInstanceInformation(o As Object) As InstanceInformation
		Dim ii As InstanceInformation = Nothing
		If Not IsNothing(o) Then
			Dim t As Type = o.GetType()
			Dim ci As Integer = GetClassIndex(t)
			ii = New InstanceInformation
			ii.ClassIndex = ci
			ii.Instance = o
		End If
		Return ii
	End Function

	''' <summary>
	''' A new object gets the next free position. Nothing is not registered and yields
	''' INVALID_INDEX.
	''' </summary>
	Private Function GetInstanceIndex(o As Object) As Integer
		Dim index As Integer = INVALID_INDEX
		If (Not _instanceIndexMap.ContainsKey(o)) Then
			Dim ii As InstanceInformation = CreateInstanceInformation(o)
			If (Not IsNothing(ii)) Then
				_instanceArray.Add(ii)
				index = _instanceArray.Count - 1
				_instanceIndexMap.Add(o, index)
			End If
		Else
			_instanceIndexMap.TryGetValue(o, index)
		End If

		Return index
	End Function

	Public Function IsRegistedInstance(o As Object) As Boolean
		Return _instanceIndexMap.ContainsKey(o)
	End Function

#End Region

#Region "Field Name Section"

	''' <summary>
	''' Two classes with a field of the same name share one index.
	''' </summary>
	Private Function GetFieldNameIndex(name As String) As Integer
		Dim index As Integer = INVALID_INDEX
		If (Not _fieldNameIndexMap.ContainsKey(name)) Then
			_fieldNameArray.Add(name)
			index = _fieldNameArray.Count - 1
			_fieldNameIndexMap.Add(name, index)
		Else
			_fieldNameIndexMap.TryGetValue(name, index)
		End If

		Return index
	End Function

#End Region

	Private Function GetClassInformationByInstanceIndex(instanceIndex As Integer) As ClassInformation
		Return _classArray(_instanceArray(instanceIndex).ClassIndex)
	End Function

#Region "Static Function"

	''' <summary>
	''' Only arrays, ArrayList and List(Of T) count as collections. The copy goes into array only
	''' when the caller passes a non-Nothing array, so callers must supply a placeholder to receive
	''' it.
	''' </summary>
	Private Shared Function IsCollection(o As Object, Optional ByRef array As Object() = Nothing) As Boolean
		If Not IsNothing(o) Then
			If IsArray(o) Then
				If Not IsNothing(array) Then
					array = ToArray(o)
				End If
				Return True
			End If

			If TypeOf o Is ArrayList Then
				If Not IsNothing(array) Then
					array = DirectCast(o, ArrayList).ToArray()
				End If
				Return True
			End If

			Dim t As Type = o.GetType()
			If t.IsGenericType AndAlso (t.GetGenericTypeDefinition() = GetType(List(Of ))) Then
				If Not IsNothing(array) Then
					array = ToArray(o)
				End If
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Builds an instance only for an open generic definition whose parameter count matches the
	''' given arguments. A closed type such as List(Of Integer) fails the first check and yields
	''' Nothing, which makes CreateArray fall back to Activator.CreateInstance(t).
	''' </summary>
	Public Shared Function DynamicCreateGenericType(genericType As Type, genericArgMetadata As Type()) As Object
		Dim instance As Object = Nothing

		If genericType.IsGenericType AndAlso genericType = genericType.GetGenericTypeDefinition() Then
			Dim arity As Integer = genericType.GetGenericArguments().Length

			If arity = genericArgMetadata.Length Then
				Dim definition As Type = genericType.GetGenericTypeDefinition()
				Dim constructed As Type = definition.MakeGenericType(genericArgMetadata)
				instance = Activator.CreateInstance(constructed)
			End If
		End If

		Return instance
	End Function

	Public Shared Function CreateArray(t As Type) As Object
		Dim typeList As New List(Of Type)
		For Each genericArgument As Type In t.GetGenericArguments()
			typeList.Add(genericArgument)
		Next
		Dim o As Object = DynamicCreateGenericType(t, typeList.ToArray())
		If (IsNothing(o)) Then
			o = Activator.CreateInstance(t)
		End If
		Return o
	End Function

	''' <summary>
	''' Copies any IEnumerable into an Object array. If the input is not enumerable, the cast error
	''' is printed and an empty array is returned.
	''' </summary>
	Public Shared Function ToArray(o As Object) As Object()
		Dim tmpList As New ArrayList()
		Try
			If Not IsNothing(o) Then
				For Each member As Object In DirectCast(o, System.Collections.IEnumerable)
					tmpList.Add(member)
				Next member
			End If
		Catch ex As Exception
			Debug.Print("ToArray: error " & ex.ToString())
		End Try

		Return tmpList.ToArray()
	End Function

#End Region

#Region "Write Section"

	''' <summary>
	''' Both Write and Read start from these two entries. This makes List(Of String) class 0 and
	''' List(Of Integer) class 1, the types of the header's name lists and class-index list.
	''' </summary>
	Private Sub ClearInformations()
		_classArray.Clear()
		_instanceArray.Clear()
		_fieldNameArray.Clear()
		_classIndexMap.Clear()
		_instanceIndexMap.Clear()
		_fieldNameIndexMap.Clear()

		GetClassIndex(GetType(List(Of String)))
		GetClassIndex(GetType(List(Of Integer)))
	End Sub

	''' <summary>
	''' Works depth-first. Each DataContract instance becomes a head tag with its index, then one
	''' tag per DataMember field numbered by the pooled field name, then a tail tag. The objects its
	''' fields reference follow after that. Already registered instances are skipped, so cycles end
	''' and shared objects are written once. For a root A that references B and C, A gets index 0, B
	''' 1 and C 2. Objects that are not DataContract types produce no blocks.
	''' </summary>
	Private Sub MakeBlock(o As Object, blocks As List(Of ByBlock))
		If Not IsNothing(o) AndAlso Not _instanceIndexMap.ContainsKey(o) Then			  ' skip instances already written
			Dim t As Type = o.GetType()
			If (IsDataContractClass(t)) Then
				Dim index As Integer = GetInstanceIndex(o)
				If (index <> INVALID_INDEX) Then
					blocks.Add(TagBlock.CreateHeadTag(index))
					Dim referenceObjectSet As New HashSet(Of Object)
					Dim fis As FieldInfo() = GetClassInformationByInstanceIndex(index).Fields
					For Each fi As FieldInfo In fis
						Dim v As Object = fi.GetValue(o)
						If Not IsNothing(v) Then								   ' yes, here is strong link, should be replace as data block assign pair
							' Registers the value's class so its name appears in the class list.
							' Nothing values still get a tag below.
							GetClassIndex(v.GetType())
						End If
						blocks.Add(CType(TagBlock.CreateTag(GetFieldNameIndex(fi.Name), v), ByBlock))
						blocks(blocks.Count - 1).CollectReferenceObject(referenceObjectSet)
					Next

					blocks.Add(TagBlock.CreateTailTag())

					For Each reference As Object In referenceObjectSet
						MakeBlock(reference, blocks)
					Next
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Looks only at attributes on t itself, not inherited ones.
	''' </summary>
	Public Shared Function IsDataContractClass(t As Type) As Boolean
		For Each a As [Attribute] In t.GetCustomAttributes(False)
			Dim dc As DataContractAttribute = TryCast(a, DataContractAttribute)
			If Not IsNothing(dc) Then
				Return True
			End If
		Next
		Return False
	End Function

	''' <summary>
	''' Strips NUL, backspace, tab, LF and CR from both ends. It is applied to field names both when
	''' FieldMap is built and when Read looks a name up.
	''' </summary>
	Public Shared Function Trim(v As String) As String
		If IsNothing(v) Then
			Return v
		Else
			Return v.Trim(Chr(0), Chr(8), Chr(9), Chr(10), Chr(13), Chr(10))
		End If
	End Function

	''' <summary>
	''' Stream layout: magic number, header head tag, tag 0 class names, tag 1 class index per
	''' instance, tag 2 field names, tail tag, body blocks, EOF tag. The header is written after the
	''' body has been serialized, so the tables are complete.
	''' </summary>
	Public Sub Write(stream As Stream, o As Object, magic As Long)
		ClearInformations()

		Dim blocks As New List(Of ByBlock)
		MakeBlock(o, blocks)
		' Lists, arrays and dictionaries nested in a value take their class index only as they are
		' written, so the blocks are written to a buffer first and copied after the class list.
		Dim body As New MemoryStream()
		For Each b As ByBlock In blocks
			b.Write(body, Me)
		Next
		PutMagic(stream, magic)
		TagBlock.CreateHeadTag(INVALID_INDEX).Write(stream, Me)

		Dim classNameList As New List(Of String)
		For Each ci As ClassInformation In _classArray
			classNameList.Add(ci.Name)
		Next
		' In the header, tag numbers 0, 1 and 2 identify sections, not field names.
		TagBlock.CreateTag(0, classNameList).Write(stream, Me)

		Dim instanceClassIndexes As New List(Of Integer)				' instanceIndexArray <-- instanceClassIndexArray <--> classArray  instanceIndexArray <--> instanceArray
		For Each ii As InstanceInformation In _instanceArray
			instanceClassIndexes.Add(ii.ClassIndex)
		Next
		TagBlock.CreateTag(1, instanceClassIndexes).Write(stream, Me)

		' class fields                                                  fieldArray
		TagBlock.CreateTag(2, _fieldNameArray).Write(stream, Me)

		TagBlock.CreateTailTag().Write(stream, Me)

		body.WriteTo(stream)

		TagBlock.CreateEofTag().Write(stream, Me)
	End Sub

#End Region

#Region "Read Section"

	''' <summary>
	''' Runs in two phases. The header loop rebuilds the tables and creates every instance empty.
	''' The body loop then fills fields by index, so references can point to any instance. The
	''' result is the instance of the first head tag in the body, which MakeBlock writes for the
	''' root. It is Nothing if the body has no head tag.
	''' </summary>
	Public Function Read(stream As Stream) As Object
		Dim result As Object = Nothing

		ClearInformations()
		GetMagic(stream)

		' Read all informations
		While True																' read head block
			Dim tag As TagBlock = CType(TagBlock.CreateEmptyTag(), TagBlock)
			tag.Read(stream, Me)

			If tag.IsHeadTag() Then

			ElseIf tag.IsTailTag() Then
				Exit While
			ElseIf tag.TagNo = 0 Then
				' The two lists pre-registered by ClearInformations are dropped here. The stored
				' class list already begins with them, because Write ran ClearInformations too.
				_classArray.Clear()					  ' make sure the first notification
				_classIndexMap.Clear()
				For Each name As String In DirectCast(tag.ResolveValue(), System.Collections.IEnumerable)
					Dim ci As New ClassInformation
					ci.Name = name
					ci.ClassType = NameToType(name)
					ci.Fields = GetFieldInformations(ci.ClassType, ci.FieldMap)
					_classArray.Add(ci)
					_classIndexMap.Add(name, _classArray.Count - 1)
				Next
			ElseIf tag.TagNo = 1 Then
				_instanceArray.Clear()
				_instanceIndexMap.Clear()
				For Each ci As Integer In DirectCast(tag.ResolveValue(), System.Collections.IEnumerable)  ' for class index
					Dim ii As New InstanceInformation
					ii.ClassIndex = ci
					Dim instanceType As Type = _classArray(ci).ClassType
					' A class name that cannot be resolved, or a type without
					' DataContractAttribute, stops the read.
					If IsNothing(instanceType) OrElse Not IsDataContractClass(instanceType) Then
						Throw New SerializationException("Instance type is not a data contract: " & _classArray(ci).Name)
					End If
					' The type needs a parameterless constructor, otherwise Activator throws.
					Dim instance As Object = Activator.CreateInstance(instanceType, New Object() {})
					ii.Instance = instance
					_instanceArray.Add(ii)
					_instanceIndexMap.Add(instance, _instanceArray.Count - 1)
				Next
			ElseIf tag.TagNo = 2 Then
				_fieldNameArray = CType(tag.ResolveValue(), List(Of String))
			Else
				' Any other tag number ends the header.
				Exit While
			End If
		End While

		Dim isFirst As Boolean = True
		Dim currentInstance As Integer = INVALID_INDEX

		' Read all data
		While True
			Dim tag As TagBlock = CType(TagBlock.CreateEmptyTag(), TagBlock)
			tag.Read(stream, Me)
			' Tail and EOF tags carry no value, so this yields Nothing for them.
			Dim value As Object = tag.ResolveValue()
			If tag.IsEofTag() Then
				Exit While
			ElseIf tag.IsHeadTag() Then
				currentInstance = CType(value, Integer)
				If isFirst Then
					result = _instanceArray(currentInstance).Instance
					isFirst = False
				End If
			ElseIf tag.IsTailTag() Then
				currentInstance = INVALID_INDEX
			Else
				If tag.IsTailTag() Then
					' do nothing
				Else
					If currentInstance <> INVALID_INDEX Then
						Dim ii As InstanceInformation = _instanceArray(currentInstance)
						If Not IsNothing(ii) AndAlso ii.ClassIndex <> INVALID_INDEX Then
							Dim ci As ClassInformation = GetClassInformation(ii.ClassIndex)
							Dim fieldIndex As Integer
							' The tag number indexes the pooled names. A name that the instance's
							' class no longer has is skipped without error.
							Dim fieldName As String = _fieldNameArray(tag.TagNo)
							fieldName = Trim(fieldName)
							If ci.FieldMap.TryGetValue(fieldName, fieldIndex) Then
								Dim t As Type = ci.Fields(fieldIndex).FieldType
								Try
									' Enum fields receive a numeric value, which is converted into
									' the enum type before assignment.
									If t.IsSubclassOf(GetType([Enum])) Then
										value = Convert.ChangeType([Enum].ToObject(t, value), t)

									End If
									' A failed assignment is printed and the field keeps its
									' constructor default. Reading continues.
									ci.Fields(fieldIndex).SetValue(ii.Instance, value)

								Catch ex As Exception
									Debug.Print("exception:" & ex.ToString())
									Debug.Print(ex.StackTrace)
								End Try
							End If
						End If
					End If
				End If
			End If
		End While
		Return result
	End Function

	''' <summary>
	''' Tries Type.GetType first, then the assembly given to the constructor. After that it matches
	''' System.Drawing Color, Point and their arrays by full name. It returns Nothing if all of
	''' these fail.
	''' </summary>
	Private Function NameToType(name As String) As Type
		Dim t As Type = Type.GetType(name)
		If IsNothing(t) Then
			t = _asm.GetType(name)
			If IsNothing(t) Then
				If (GetType(System.Drawing.Color).FullName.Equals(name)) Then
					t = GetType(System.Drawing.Color)
				ElseIf (GetType(System.Drawing.Color()).FullName.Equals(name)) Then
					t = GetType(System.Drawing.Color())
				ElseIf (GetType(System.Drawing.Point).FullName.Equals(name)) Then
					t = GetType(System.Drawing.Point)
				ElseIf (GetType(System.Drawing.Point()).FullName.Equals(name)) Then
					t = GetType(System.Drawing.Point())
				End If

			End If
		End If
		Return t
	End Function

	Private Shared Sub PutMagic(stream As Stream, magic As Long)
		ByBlock.WriteLong(stream, magic)
	End Sub

	''' <summary>
	''' Read calls this only to move past the magic number; the value is not checked.
	''' </summary>
	Public Shared Function GetMagic(stream As Stream) As Long
		Return ByBlock.ReadLong(stream)
	End Function

#End Region

End Class
