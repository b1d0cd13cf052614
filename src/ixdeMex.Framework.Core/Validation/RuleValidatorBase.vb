' Base for validators that judge only the target's Value: subclasses implement IsValid, and a
' false result gives a ValidationResult that carries Message.
Namespace Validation

    Public MustInherit Class RuleValidatorBase
        Implements ITargetValidator

        Public Sub New()
            ' Message starts as the Invalid resource, and subclasses may overwrite it.
            Message = My.Resources.Validation.Invalid
        End Sub

        Protected Property Message As String

        Protected MustOverride Function IsValid(ByVal value As Object) As Boolean

        Public Overridable Function Validate(target As ValidationTarget) As ValidationResult Implements ITargetValidator.Validate
            If IsValid(target.Value) Then
                Return ValidationResult.Success
            Else
                Return New ValidationResult(Message)
            End If
        End Function

    End Class

End Namespace
