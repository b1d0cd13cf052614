Namespace Validation

    Public Module PredicateValidatorExtensions


        ''' <summary>
        ''' Validates that the given function returns true
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object</typeparam>
        ''' <typeparam name="TTarget">The type of the target object</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="predicate">The predicate that must be satisfied</param>
        ''' <param name="message">The error message</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Must(Of TSource As IValidatable, TTarget)(group As ITargetValidatorGroup(Of TSource, TTarget), predicate As Func(Of TSource, Boolean), Optional message As String = Nothing) As ITargetValidatorGroup(Of TSource, TTarget)
            ' Adapts the typed predicate to the object-based signature; the source passed at
            ' validation time must be a TSource.
            group.Validators.Add(New PredicateValidator(Function(x) predicate(x), message))
            Return group
        End Function

    End Module

End Namespace
