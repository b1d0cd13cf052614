Namespace ixdeMex.Launcher.Services.Internal
Friend Module ParserExtensions
    <System.Runtime.CompilerServices.Extension>
    Public Function RemoveKey(arg As String, key As String) As String
        ' Keeps everything after the first key.Length characters, so arg "--port=80" with key
        ' "--port=" gives "80"; it does not check that arg starts with key, and an arg shorter
        ' than key throws.
        Return arg.Substring(key.Length, arg.Length - key.Length)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ConvertTo(Of T)(value As String) As T
        Dim result As Object = Nothing

        ' Enums are parsed from their member name (or a numeric string) by Enum.Parse; every other
        ' target type goes through Convert.ChangeType.
        If GetType(T).IsEnum Then
            result = [Enum].Parse(GetType(T), value)
        Else
            result = Convert.ChangeType(value, GetType(T))
        End If

        Return CType(result, T)
    End Function
End Module
End Namespace
