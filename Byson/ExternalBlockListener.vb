' Callback contract that lets a BysonMap hand the writing and reading of external values to its
' owner.
Imports System.IO
Public Interface ExternalBlockListener
    Sub Write(ByVal stream As Stream, ByVal map As BysonMap, ByVal o As Object)
    Function Read(ByVal stream As Stream, ByVal map As BysonMap, ByVal typename As String) As Object
End Interface
