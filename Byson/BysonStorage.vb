' Serializes and deserializes object graphs through BysonMap, tagging each stream with the magic
' number and using the assembly given at construction. Every Write or Read builds a new BysonMap
' and registers this object as its external block listener. It also holds a serializing or
' deserializing flag for the length of the call, which IsStoraging reports. The path overloads
' open the file, delegate to the stream overloads and close the file in a Finally. External blocks
' are routed to the overridable ExternalWrite and ExternalRead, whose base versions fail a
' Trace.Assert.
Imports System.Reflection
Imports System.IO
Public Class BysonStorage
    Implements ExternalBlockListener
    Private _isDeserializing As Boolean = False
    Private _isSerializing As Boolean = False
    Private _magicNo As Long = 0
    Private _asm As Assembly
    Sub New(ByVal magicNo As Long, ByVal asm As Assembly)
        _magicNo = magicNo
        _asm = asm
    End Sub
    Public Function IsStoraging() As Boolean
        Return IsDeserializing() OrElse IsSerializing()
    End Function
    Private Function IsDeserializing() As Boolean
        Return _isDeserializing
    End Function
    Private Function IsSerializing() As Boolean
        Return _isSerializing
    End Function
    Public Sub Write(ByVal stream As Stream, ByVal o As Object)
        Try
            ' The flag is set before the map runs, so IsStoraging is true during any listener
            ' callback, and the Finally clears it even when the map throws.
            _isSerializing = True
            Dim map As New BysonMap(_asm)
            map.SetExternalBlockListener(Me)
            map.Write(stream, o, _magicNo)
        Finally
            _isSerializing = False
        End Try
    End Sub
    Public Sub Write(ByVal path As String, ByVal o As Object)
        Dim fs As Stream = Nothing
        Try
            ' FileMode.Create replaces any existing file at path.
            fs = File.Open(path, FileMode.Create, FileAccess.Write)
            Write(fs, o)
        Finally
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try
    End Sub
    Public Function Read(ByVal stream As Stream) As Object
        Try
            _isDeserializing = True
            Dim map As New BysonMap(_asm)
            map.SetExternalBlockListener(Me)
            Return map.Read(stream)
        Finally
            _isDeserializing = False
        End Try
    End Function
    Public Function Read(ByVal path As String) As Object
        Dim obj As Object = Nothing
        Dim fs As Stream = Nothing
        Try
            fs = File.Open(path, FileMode.Open, FileAccess.Read)
            obj = Read(fs)
        Finally
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try
        Return obj
    End Function
    Protected Overridable Function CompairMagicNo(ByVal magicNo As Long) As Boolean
        ' This is an exact match against the constructor's magic number, and overrides may accept
        ' other values.
        Return magicNo = _magicNo
    End Function
    Public Function IsMyStream(ByVal stream As Stream) As Boolean
        ' The stream is not repositioned here after BysonMap.GetMagic reads from it, so the caller
        ' gets it back further along.
        Return Me.CompairMagicNo(BysonMap.GetMagic(stream))
    End Function
    Public Function IsMyFile(ByVal path As String) As Boolean
        Dim bIsMyFile As Boolean = False
        Dim fs As Stream = Nothing
        Try
            ' Failures of any kind while opening or reading are swallowed, so a missing or
            ' unreadable file yields False instead of an exception.
            fs = File.Open(path, FileMode.Open, FileAccess.Read)
            bIsMyFile = IsMyStream(fs)
        Catch ex As Exception

        Finally
            If Not IsNothing(fs) Then
                fs.Close()
            End If
        End Try
        Return bIsMyFile
    End Function
#Region "ExternalBlockListener接口"
    Protected Overridable Sub ExternalWrite(ByVal stream As Stream, ByVal map As BysonMap, ByVal o As Object)
        Trace.Assert(False)
    End Sub

    ''' <summary>
    ''' This private explicit implementation is reached by the map only through the interface, and
    ''' it forwards to the overridable method.
    ''' </summary>
    Private Sub ExternalBlockListener_Write(ByVal stream As Stream, ByVal map As BysonMap, ByVal o As Object) Implements ExternalBlockListener.Write
        Me.ExternalWrite(stream, map, o)
    End Sub

    Protected Overridable Function ExternalRead(ByVal stream As Stream, ByVal map As BysonMap, ByVal typename As String) As Object
        Trace.Assert(False)
        Return Nothing
    End Function

    Private Function ExternalBlockListener_Read(ByVal stream As Stream, ByVal map As BysonMap, ByVal typename As String) As Object Implements ExternalBlockListener.Read
        Return Me.ExternalRead(stream, map, typename)
    End Function
#End Region
End Class
