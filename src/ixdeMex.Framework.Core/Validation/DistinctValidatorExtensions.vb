Namespace Validation

    Public Module DistinctValidatorExtensions

        ''' <summary>
        ''' Validates that the items are distinct from one another
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source</typeparam>
        ''' <typeparam name="TTarget">The type of the target</typeparam>
        ''' <param name="group">The group of validators to which the 'distinct' rule will be applied</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Distinct(Of TSource As IValidatable, TTarget As IEnumerable)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget)) As ITargetValidatorGroup(Of TSource, TTarget)
            'Equality is checked by default, so the getter just returns the value
            Dim getter As Func(Of Object, Object) = Function(x) x
            ' Each item is its own key here, so the items' own equality decides distinctness.
            group.Validators.Add(New DistinctValidator(getter))
            Return group
        End Function

        ''' <summary>
        ''' Validates that the items are distinct from one another
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source</typeparam>
        ''' <typeparam name="TTarget">The type of the target</typeparam>
        ''' <typeparam name="TItem">The type of item in the target collection</typeparam>
        ''' <param name="group">The group of validators to which the 'distinct' rule will be applied</param>
        ''' <param name="getter">The function that returns the value to be compared for distinctness. By default distinctness is determined by equality of the items. This is used to specify the 'key' value of each item.</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Distinct(Of TSource As IValidatable, TTarget As IEnumerable, TItem)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), getter As Func(Of TItem, Object)) As ITargetValidatorGroup(Of TSource, TTarget)
            ' Adapts the typed getter to the object-based signature DistinctValidator uses. Every
            ' item in the collection must be a TItem, or the call fails during validation. TItem
            ' is not inferred from the group, so it may need to be given explicitly.
            Dim weCallThis As Func(Of Object, Object) = Function(x) getter(x)
            ' Only the key returned by the getter is compared. For example, items with ids 1, 2
            ' and 1 fail even when their other properties differ.
            group.Validators.Add(New DistinctValidator(weCallThis))
            Return group
        End Function

    End Module

End Namespace
