Imports ixdeMex.Framework.Core.Collections

Namespace Validation

    ''' <summary>
    ''' Adds a rule that validates each item of a collection property with that item's own rules.
    ''' </summary>
    Public Module ValidateValidatorExtensions

        ''' <summary>
        ''' Checks if all of the items have validated successfully
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object</typeparam>
        ''' <typeparam name="TTarget">The type of the target collection</typeparam>
        ''' <param name="group">The validator group to which the rule will be applied</param>
        ''' <returns>The validator group for easy fluent calling style</returns>
        <System.Runtime.CompilerServices.Extension()>
        Public Function ValidateItems(Of TSource As IValidatable, TTarget As IEnumerable(Of IValidate))(ByVal group As ITargetValidatorGroup(Of TSource, TTarget)) As ITargetValidatorGroup(Of TSource, TTarget)
            ' The TTarget constraint means the property's type already matches what
            ' ValidateItemsValidator requires; only a null value still throws.
            group.Validators.Add(New ValidateItemsValidator)
            Return group
        End Function

    End Module

End Namespace
