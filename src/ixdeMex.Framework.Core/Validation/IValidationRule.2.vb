Namespace Validation
''' <summary>
''' A single validation check. AllowNullItem tells whether a missing item is accepted.
''' </summary>
Public Interface IValidationRule

    ''' <summary>
    ''' Gets a value indicating whether this rule allows <c>Nothing</c> value.
    ''' </summary>
    ReadOnly Property AllowNullItem() As Boolean

    ''' <summary>
    ''' Validates this instance.
    ''' </summary>
    Function Validate() As ValidationRuleResult

End Interface

End Namespace
