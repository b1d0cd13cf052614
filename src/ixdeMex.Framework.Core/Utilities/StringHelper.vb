' Tests groups of strings for null or empty entries, and turns a bare format specifier into a
' composite format item.
Namespace Utilities
    ''' <summary>
    ''' 字符串操作
    ''' </summary>
    Public NotInheritable Class StringHelper
        ''' <summary>
        ''' With no arguments the Any checks return False and the All checks return True.
        ''' </summary>
        Public Shared Function AnyNullOrEmpty(ParamArray values As String()) As Boolean
            Return values.Any(Function(x) String.IsNullOrEmpty(x))
        End Function

        Public Shared Function AllNullOrEmpty(ParamArray values As String()) As Boolean
            Return values.All(Function(x) String.IsNullOrEmpty(x))
        End Function

        Public Shared Function AnyNotNullOrEmpty(ParamArray values As String()) As Boolean
            Return values.Any(Function(x) Not String.IsNullOrEmpty(x))
        End Function

        Public Shared Function AllNotNullOrEmpty(ParamArray values As String()) As Boolean
            Return values.All(Function(x) Not String.IsNullOrEmpty(x))
        End Function

        ''' <summary>
        ''' Text without an opening brace, such as "N2", becomes "{0:N2}", and text that has one is
        ''' returned unchanged. A Nothing stringFormat throws NullReferenceException.
        ''' </summary>
        Public Shared Function GetEffectiveStringFormat(stringFormat As String) As String
            If stringFormat.IndexOf("{"c) < 0 Then
                stringFormat = "{0:" + stringFormat + "}"
            End If
            Return stringFormat
        End Function

    End Class
End Namespace
