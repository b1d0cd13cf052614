' Validates one ValidationTarget and returns a ValidationResult for it.
Namespace Validation

    Public Interface ITargetValidator

        Function Validate(target As ValidationTarget) As ValidationResult

    End Interface

End Namespace
