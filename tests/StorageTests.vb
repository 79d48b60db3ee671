Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization
Imports Byson
Imports Sample
Imports Xunit

''' <summary>
''' Each test round-trips values through MyStorage, BysonStorage or BysonMap, mostly in a
''' MemoryStream rewound to 0 before reading, and then compares fields read through reflection.
''' </summary>
Public Class StorageTests

    ''' <summary>
    ''' Public is left out, so only non-public instance fields match, and GetField returns a base
    ''' class's private fields only when asked on that base class itself.
    ''' </summary>
    Private Const Fields As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>
    ''' Climbs BaseType until some class in the chain declares the named field. A name that no class
    ''' declares runs t out to Nothing and ends in a NullReferenceException.
    ''' </summary>
    Private Shared Function Field(o As Object, name As String) As Object
        Dim t As Type = o.GetType()
        While t.GetField(name, Fields) Is Nothing
            t = t.BaseType
        End While
        Return t.GetField(name, Fields).GetValue(o)
    End Function

    ''' <summary>
    ''' Builds a note the same way the form's click handler does: size and colour in the
    ''' constructor, then position and text.
    ''' </summary>
    Private Shared Function Note(size As FontSize, color As FontColor, x As Integer, y As Integer, content As String) As Text
        Dim t As New Text(size, color)
        t.X = x
        t.Y = y
        t.Content = content
        Return t
    End Function

    <Fact>
    Public Sub Notes_are_saved_and_opened_again()
        ' These four objects are shared between notes (small by notes 0 and 2, blue by notes 1 and
        ' 2), so the identity checks below have something to test.
        Dim small As New FontSize("Small", 8)
        Dim large As New FontSize("Large", 20)
        Dim red As New FontColor("Red", Color.Red)
        Dim blue As New FontColor("Blue", Color.Blue)
        Dim doc As New Document
        doc.List.Add(Note(small, red, 10, 20, "first"))
        ' Non-ASCII text and the empty string of the next note both have to survive the round trip
        ' unchanged.
        doc.List.Add(Note(large, blue, 30, 40, "二つ目 note"))
        doc.List.Add(Note(small, blue, 50, 60, ""))
        Dim path As String = IO.Path.GetTempFileName()
        Try
            Dim storage As New MyStorage
            storage.Write(path, doc)
            Dim back As Document = CType(storage.Read(path), Document)

            Assert.Equal(3, back.List.Count)
            For i As Integer = 0 To 2
                Dim a As Text = doc.List(i), b As Text = back.List(i)
                Assert.Equal(a.Content, b.Content)
                Assert.Equal(New Point(a.X, a.Y), New Point(b.X, b.Y))
                ' The private font fields are compared part by part, by size or ARGB and display
                ' name, rather than with Equals.
                Dim sizeA As FontSize = Field(a, "_size"), sizeB As FontSize = Field(b, "_size")
                Assert.Equal(sizeA.Size, sizeB.Size)
                Assert.Equal(sizeA.ToString(), sizeB.ToString())
                Dim colorA As FontColor = Field(a, "_color"), colorB As FontColor = Field(b, "_color")
                Assert.Equal(colorA.Color.ToArgb(), colorB.Color.ToArgb())
                Assert.Equal(colorA.ToString(), colorB.ToString())
            Next
            ' Shared objects must still be one object after reading, not two equal copies.
            Assert.Same(Field(back.List(0), "_size"), Field(back.List(2), "_size"))
            Assert.Same(Field(back.List(1), "_color"), Field(back.List(2), "_color"))
        Finally
            File.Delete(path)
        End Try
    End Sub

    <Fact>
    Public Sub Fields_left_empty_come_back_empty()
        Dim stream As New MemoryStream
        Dim storage As New MyStorage
        ' A Text with nothing set: Content must come back as Nothing, not "", and both font fields
        ' as Nothing.
        storage.Write(stream, New Text())
        stream.Position = 0
        Dim back As Text = CType(storage.Read(stream), Text)
        Assert.Null(back.Content)
        Assert.Null(Field(back, "_size"))
        Assert.Null(Field(back, "_color"))
    End Sub

    <Fact>
    Public Sub Only_own_files_are_recognised()
        Dim storage As New MyStorage
        Dim mine As String = Path.GetTempFileName(), other As String = Path.GetTempFileName(), cut As String = Path.GetTempFileName()
        Try
            storage.Write(mine, New Document)
            ' Same assembly but a different first constructor argument, so a file that differs
            ' only in its header is rejected.
            Call New BysonStorage(777777778, GetType(Document).Assembly).Write(other, New Document)
            ' The first half of the magic number alone.
            File.WriteAllBytes(cut, File.ReadAllBytes(mine).Take(4).ToArray())
            Assert.True(storage.IsMyFile(mine))
            Assert.False(storage.IsMyFile(other))
            Assert.False(storage.IsMyFile(cut))
            ' A path that does not exist gives False rather than an exception.
            Assert.False(storage.IsMyFile(mine & ".missing"))
        Finally
            File.Delete(mine)
            File.Delete(other)
            File.Delete(cut)
        End Try
    End Sub

    <Fact>
    Public Sub A_note_draws_in_its_colour()
        ' Same ARGB as Color.Blue. The loop counts exact matches only, so anti-aliased edge pixels
        ' are ignored and at least one fully inked pixel is required.
        Dim blue As Color = Color.FromArgb(255, 0, 0, 255)
        Using bmp As New Bitmap(200, 60), g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Note(New FontSize("Large", 20), New FontColor("Blue", blue), 5, 5, "WWW").draw(g)
            Dim painted As Integer = 0
            For x As Integer = 0 To bmp.Width - 1
                For y As Integer = 0 To bmp.Height - 1
                    If bmp.GetPixel(x, y).ToArgb() = blue.ToArgb() Then painted += 1
                Next
            Next
            Assert.True(painted > 0)
        End Using
    End Sub

    ''' <summary>
    ''' Two values of each element type, named as in the Test fields: the first fills the scalar
    ''' field, both fill the array, List, Dictionary and ArrayList.
    ''' </summary>
    Private Shared ReadOnly Samples As (Name As String, Type As Type, Values As Object())() = {
        ("Byte", GetType(Byte), {CByte(1), CByte(200)}),
        ("Char", GetType(Char), {"x"c, "é"c}),
        ("Short", GetType(Short), {CShort(-3), CShort(30000)}),
        ("Integer", GetType(Integer), {-7, 123456}),
        ("Long", GetType(Long), {-1L, 1L << 40}),
        ("Single", GetType(Single), {1.5F, -2.25F}),
        ("Double", GetType(Double), {3.14, -1.0E+100}),
        ("String", GetType(String), {"テキスト", ""}),
        ("Enum", GetType(Test.TSEnum), {CType(2, Test.TSEnum), Test.TSEnum.Ts1}),
        ("Date", GetType(DateTime), {New DateTime(2020, 1, 2, 3, 4, 5), DateTime.MaxValue}),
        ("Bool", GetType(Boolean), {True, False}),
        ("Point", GetType(Point), {New Point(3, -5), New Point(0, 7)}),
        ("Color", GetType(Color), {Color.FromArgb(255, 10, 20, 30), Color.FromArgb(128, 1, 2, 3)})
    }

    Private Shared Function Filled(fi As FieldInfo) As Object
        Dim t As Type = fi.FieldType
        If t Is GetType(ArrayList) Then
            ' An ArrayList has no element type, so samples are chosen by name: "_arrayListDouble"
            ' starts with "_arrayList" & "Double" and gets {3.14, -1.0E+100}.
            Return New ArrayList(Samples.First(Function(s) fi.Name.StartsWith("_arrayList" & s.Name)).Values)
        End If
        ' Arrays use their element type and generics their last type argument, so a Dictionary's
        ' value type decides. A type missing from Samples makes First throw.
        Dim elementType As Type = If(t.IsArray, t.GetElementType(), If(t.IsGenericType, t.GetGenericArguments().Last(), t))
        Dim values As Object() = Samples.First(Function(s) s.Type Is elementType).Values
        If t.IsArray Then
            Dim a As Array = Array.CreateInstance(elementType, values.Length)
            ' Copying from Object() into the typed array unboxes each sample, so an Integer() gets
            ' {-7, 123456}.
            Array.Copy(values, a, values.Length)
            Return a
        ElseIf t.IsGenericType Then
            Dim o As Object = Activator.CreateInstance(t)
            For i As Integer = 0 To values.Length - 1
                ' Two type arguments mean a keyed Add, for example Add("k0", 1.5F) then Add("k1",
                ' -2.25F). The key must therefore accept a String.
                t.GetMethod("Add").Invoke(o, If(t.GetGenericArguments().Length = 2, {"k" & i, values(i)}, {values(i)}))
            Next
            Return o
        End If
        Return values(0)
    End Function

    <Fact>
    Public Sub Every_value_kind_comes_back_equal()
        Dim original As New Test
        ' Every non-public instance field of Test is filled, so a new field whose type is not in
        ' Samples fails the test here.
        For Each fi As FieldInfo In GetType(Test).GetFields(Fields)
            fi.SetValue(original, Filled(fi))
        Next

        Dim stream As New MemoryStream
        Dim storage As New MyStorage
        storage.Write(stream, original)
        stream.Position = 0
        Dim back As Test = CType(storage.Read(stream), Test)

        For Each fi As FieldInfo In GetType(Test).GetFields(Fields)
            Dim expected As Object = fi.GetValue(original)
            If fi.Name = "_arrayListEnum" Then
                ' An ArrayList keeps no element type, so its enums come back as their numbers.
                expected = New ArrayList(DirectCast(expected, ArrayList).Cast(Of Object).Select(Function(v) CInt(v)).ToArray())
            End If
            ' xUnit compares arrays, lists and dictionaries element by element, so distinct
            ' instances with equal contents pass.
            Assert.Equal(expected, fi.GetValue(back))
        Next
    End Sub
    <Fact>
    Public Sub Streams_end_where_their_writer_stopped()
        Dim storage As New MyStorage
        Dim stream As New MemoryStream
        For Each content As String In {"one", "two"}
            Dim doc As New Document
            doc.List.Add(Note(New FontSize("Small", 8), New FontColor("Red", Color.Red), 1, 2, content))
            ' Both documents go into one stream back to back. Each Read has to stop at its own end
            ' so that the next Read starts at the second document.
            storage.Write(stream, doc)
        Next
        stream.Position = 0
        Assert.Equal("one", CType(storage.Read(stream), Document).List(0).Content)
        Assert.Equal("two", CType(storage.Read(stream), Document).List(0).Content)

        ' Without its end tag, the second read fails instead of reading on for ever.
        Dim cut As New MemoryStream(stream.ToArray(), 0, CInt(stream.Length) - 4)
        ' The cut stream loses only the last four bytes of the second document, so this first read
        ' still succeeds.
        storage.Read(cut)
        ' Run on a task so that a read that never ends cannot hang the suite. Wait(10000) then
        ' returns False without throwing, and Assert.Throws fails.
        Dim reading As Task = Task.Run(Function() storage.Read(cut))
        ' Wait wraps the reader's exception in an AggregateException, so the EndOfStreamException
        ' is checked as its inner exception.
        Assert.IsType(Of EndOfStreamException)(Assert.Throws(Of AggregateException)(Sub() reading.Wait(10000)).InnerException)
    End Sub

    <Fact>
    Public Sub A_map_without_listener_skips_outside_values()
        Dim stream As New MemoryStream
        Call New BysonMap(GetType(FontSize).Assembly).Write(stream, New FontSize("Large", 20), 1)
        stream.Position = 0
        Dim back As FontSize = CType(New BysonMap(GetType(FontSize).Assembly).Read(stream), FontSize)
        ' The display name comes back, but Size is the Integer default 0 rather than the 20 that
        ' was written.
        Assert.Equal(0, back.Size)
        Assert.Equal("Large", back.ToString())
    End Sub

    <DataContract>
    Public Class Shape
        <DataMember> Public Name As String
    End Class

    <DataContract>
    Public Class Grid
        Inherits Shape
        <DataMember> Public Cells As Integer()()
        <DataMember> Public Rows As List(Of Long())
    End Class

    <Fact>
    Public Sub Inherited_fields_and_nested_arrays_come_back()
        Dim grid As New Grid With {.Name = "g", .Cells = {New Integer() {1, 2}, New Integer() {3}},
                                   .Rows = New List(Of Long()) From {New Long() {4L, 5L}}}
        Dim storage As New BysonStorage(5, GetType(Grid).Assembly)
        Dim stream As New MemoryStream
        storage.Write(stream, grid)
        stream.Position = 0
        Dim back As Grid = CType(storage.Read(stream), Grid)
        Assert.Equal("g", back.Name)
        ' Jagged arrays and a List of arrays are compared in depth, element by element.
        Assert.Equal(grid.Cells, back.Cells)
        Assert.Equal(grid.Rows, back.Rows)
    End Sub
End Class
