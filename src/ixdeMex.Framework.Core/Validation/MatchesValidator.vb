' Checks the text form of the validated value against a regular expression; a non-empty message
' replaces the default one.
Imports System.Text.RegularExpressions

Namespace Validation

    Public Class MatchesValidator
        Inherits RuleValidatorBase

        Private ReadOnly _Regex As Regex

        Public Sub New(regex As Regex, message As String)
            If regex Is Nothing Then Throw New ArgumentNullException("regex")

            _Regex = regex
            If Not String.IsNullOrEmpty(message) Then
                Me.Message = message
            End If

        End Sub

        Protected Overrides Function IsValid(value As Object) As Boolean

            ' Nothing and empty values pass, so an empty value can only fail through another
            ' validator. IsMatch finds a match anywhere in the text unless the pattern is
            ' anchored.
            If String.IsNullOrEmpty(value) Then Return True

            Dim strValue As String = If(TypeOf value Is String, DirectCast(value, String), value.ToString)
            Return _Regex.IsMatch(strValue)

        End Function

    End Class

End Namespace
