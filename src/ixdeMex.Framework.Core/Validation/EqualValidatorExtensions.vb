Namespace Validation

    Public Module EqualValidatorExtensions

        ''' <summary>
        ''' Checks if the given value is equal to the target
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object</typeparam>
        ''' <typeparam name="TTarget">The type of the target object</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <param name="valueGetter">A function that returns the property to check for equality</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Equal(Of TSource As IValidatable, TTarget)(ByVal group As ITargetValidatorGroup(Of TSource, TTarget), valueGetter As Func(Of TSource, Object)) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The getter returns Object, so value types are boxed and compared with Object.Equals.
            ' Both sides must be of the same type to be equal, for example Integer with Integer.
            group.Validators.Add(New EqualValidator(Function(x) valueGetter(x)))
            Return group
        End Function

    End Module

End Namespace
