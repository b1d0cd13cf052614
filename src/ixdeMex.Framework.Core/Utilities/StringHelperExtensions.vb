' Extension methods for strings: splitting camel-case words with spaces, replacing text with a
' chosen comparison mode, counting one character, and replacing placeholders in order. ReplaceEach
' is built on ReplaceFirst, so each of its replacements is ordinal and case-sensitive.
Imports System.Text.RegularExpressions
Imports System.Runtime.CompilerServices

Namespace Utilities
<HideModuleName()>
Public Module StringHelperExtensions

    <Extension()>
    Public Function SplitOnUppercase(ByVal target As String) As String
        ' A space is inserted after a lowercase letter that is followed by an uppercase one, and
        ' after an uppercase letter that begins a new capitalised word, so "XMLParserTest" becomes
        ' "XML Parser Test".
        Return Regex.Replace(target, "([a-z](?=[A-Z])|[A-Z](?=[A-Z][a-z]))", "$1 ")
    End Function

    <Extension()>
    Public Function Replace(originalString As String, oldValue As String, newValue As String,
               comparisonType As StringComparison) As String

        Dim startIndex = 0
        While True
            startIndex = originalString.IndexOf(oldValue, startIndex, comparisonType)
            If startIndex = -1 Then Exit While
            originalString = originalString.Substring(0, startIndex) &
                            newValue & originalString.Substring(startIndex + oldValue.Length)
            ' The search resumes after the inserted text, so a newValue that contains oldValue is
            ' not matched again; replacing "x" with "y" in "aXbx" using OrdinalIgnoreCase gives
            ' "ayby".
            startIndex += newValue.Length
        End While
        Return originalString
    End Function

    <Extension()>
    Public Function Count(ByVal source As String, ByVal character As Char) As Integer
        ' Nothing and the empty string both count as zero.
        If String.IsNullOrEmpty(source) Then Return 0

        Dim counter = 0
        For Each chara As Char In source

            If chara = character Then
                counter += 1
            End If
        Next

        Return counter
    End Function

    <Extension()>
    Public Function ReplaceFirst(ByVal text As String,
                                 ByVal search As String,
                                 ByVal replace As String) As String

        Dim pos As Integer = text.IndexOf(search, StringComparison.Ordinal)

        If pos < 0 Then
            Return text
        End If

        Return text.Substring(0, pos) & replace & text.Substring(pos + search.Length)
    End Function

    <Extension()>
    Public Function ReplaceEach(ByVal text As String,
                                ByVal search As String,
                                ByVal replace As String()) As String

        If (replace IsNot Nothing) Then
            For Each value As String In replace
                ' Each value takes the first placeholder still left, so "? and ?" with {"a", "b"}
                ' gives "a and b"; a Nothing array leaves the text unchanged.
                text = ReplaceFirst(text, search, value)
            Next
        End If

        Return text
    End Function
End Module
End Namespace
