Namespace Validation

    Public Interface ITargetValidatorGroup

        ''' <summary>
        ''' Mutable list; extensions such as Required add to it directly.
        ''' </summary>
        ReadOnly Property Validators As IList(Of ITargetValidator)

    End Interface

End Namespace
