' Adds a fluent Required step to a typed validator group.
Namespace Validation

    Public Module RequiredValidatorExtensions

        <Runtime.CompilerServices.Extension>
        Public Function Required(Of TSource As IValidatable, TTarget)(group As ITargetValidatorGroup(Of TSource, TTarget),
                                                                      Optional message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)

            ' A null message falls back to the default text; returning the same group lets further
            ' validator calls chain on it.
            group.Validators.Add(New RequiredValidator(message))
            Return group

        End Function

    End Module


End Namespace
