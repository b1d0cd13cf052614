' Wraps another ITargetValidator so that it runs only when a condition on the target's Source
' holds; otherwise the target counts as valid.
Namespace Validation

    Public Class ConditionValidator
        Implements ITargetValidator

        Private ReadOnly _Validator As ITargetValidator
        Private ReadOnly _Condition As Func(Of Object, Boolean)

        Public Sub New(ByVal validator As ITargetValidator, ByVal condition As Func(Of Object, Boolean))
            If validator Is Nothing Then Throw New ArgumentNullException("validator")
            If condition Is Nothing Then Throw New ArgumentNullException("condition")

            _Validator = validator
            _Condition = condition

        End Sub

        Public Function Validate(ByVal target As ValidationTarget) As ValidationResult Implements ITargetValidator.Validate
            ' A false condition skips the wrapped validator entirely, so its checks and message
            ' never apply to that source.
            If _Condition(target.Source) Then
                Return _Validator.Validate(target)
            Else
                Return ValidationResult.Success
            End If
        End Function

    End Class

End Namespace
