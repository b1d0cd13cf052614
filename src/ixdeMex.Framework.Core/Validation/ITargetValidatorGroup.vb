Namespace Validation

    Public Interface ITargetValidatorGroup

        ''' <summary>
        ''' Mutable list; extensions such as Required add to it directly.
        ''' </summary>
        ReadOnly Property Validators As IList(Of ITargetValidator)

    End Interface

End Namespace

Namespace Validation

    ''' <summary>
    ''' The validators of one rule, typed by the validated source and the validated value, so the
    ''' fluent validator extensions can chain on it.
    ''' </summary>
    Public Interface ITargetValidatorGroup(Of TSource, TTarget)
        Inherits ITargetValidatorGroup

    End Interface

End Namespace
