Imports System.Text.RegularExpressions

Namespace Validation

    Public Module MatchesValidatorExtensions

        ''' <summary>
        ''' Validates that the value matches the regex pattern
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object on which to validate this rule.</typeparam>
        ''' <typeparam name="TTarget">The type of the target object on which to validate this rule.</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="regexPattern">The regular expression (as a string) used to check if the value matches.</param>
        ''' <param name="message">The error message applied to the rule.</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Matches(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), ByVal regexPattern As String, Optional ByVal message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The Regex is built once, when the rule is set up. An invalid pattern throws here
            ' rather than during validation.
            Dim regex = New Regex(regexPattern)
            group.Validators.Add(New MatchesValidator(regex, message))
            Return group
        End Function

        ''' <summary>
        ''' Validates that the value is alpha-numeric
        ''' </summary>
        ''' <param name="rule">The group of rules to which this rule will be applied</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Function AlphaNumeric(Of TSource As IValidatable, TTarget)(ByVal rule As ITargetValidatorGroup(Of TSource, TTarget)) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The first character must be an ASCII letter and the rest ASCII letters or digits.
            ' "a1" passes and "1a" fails. Letters outside ASCII fail, and an empty value passes
            ' because MatchesValidator skips empty values.
            Return rule.Matches("^[a-zA-Z][a-zA-Z0-9]*$", My.Resources.Validation.AlphaNumeric)
        End Function

    End Module

End Namespace
