Namespace Validation

    ''' <summary>
    ''' AllValidators is the zero value, so by default a condition applies to every validator.
    ''' </summary>
    Public Enum ApplyConditionTo
        ''' <summary>
        ''' Condition should be applied to all validators.
        ''' </summary>
        AllValidators
        ''' <summary>
        ''' Condition should be applied to the current validator only.
        ''' </summary>
        CurrentValidator
    End Enum

End Namespace
