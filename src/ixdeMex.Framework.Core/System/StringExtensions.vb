' Adds three string helpers: a null-tolerant Contains that takes a comparison mode, replacement of
' the last occurrence of a substring, and removal of control characters.
Imports ixdeMex.Framework.Core
Namespace Global.System
Public Module StringExtensions

    <Runtime.CompilerServices.Extension()>
    Public Function Contains(source As String, toCheck As String, comp As StringComparison) As Boolean
        ' A Nothing source gives False instead of throwing.
        If source Is Nothing Then Return False
        Return source.IndexOf(toCheck, comp) >= 0
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ReplaceLastOccurrence(ByVal source As String, find As String, replace As String) As String
        Dim start = source.LastIndexOf(find)
        If start = -1 Then Return source
        ' Example: "a.b.c" with find "." and replace "-" gives start 3, so Remove gives "a.bc" and
        ' Insert gives "a.b-c".
        Return source.Remove(start, find.Length).Insert(start, replace)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function StripControlCharacters(ByVal target As String) As String
        If String.IsNullOrEmpty(target) Then Return target

        ' Every char for which Char.IsControl is true is dropped, so "a" & vbTab & "b" becomes
        ' "ab".
        Return New String(target.Where(Function(c) Not Char.IsControl(c)).ToArray())
    End Function

End Module
End Namespace
