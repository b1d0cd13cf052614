' A parameterless rule check that returns a ValidationRuleResult.
Namespace Validation

    Public Interface IValidationRule

        Function Validate() As ValidationRuleResult

    End Interface

End Namespace
