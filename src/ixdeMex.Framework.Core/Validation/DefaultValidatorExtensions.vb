Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Utilities

Namespace Validation

    ''' <summary>
    ''' Copies rules between objects so that validating one object also checks the others' rules.
    ''' </summary>
    Public Module DefaultValidatorExtensions
        ''' <summary>
        ''' Add rules from one validator to another. This is often used to create a group of related objects that must be validated together.
        ''' </summary>
        ''' <typeparam name="TSource">The tyoe of the source</typeparam>
        ''' <typeparam name="TItem">The type of the item whose rules will be added to the source</typeparam>
        ''' <param name="source">The object to add the rules to</param>
        ''' <param name="item">The item whose rules will be added to the source</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddRules(Of TSource As IValidate, TItem As IValidate)(ByVal source As TSource, ByVal item As TItem)
            ' The rule objects themselves are added, not copies, and each still checks the item it
            ' was created for. Rules added to the item later are not picked up, and calling this
            ' twice adds every rule twice.
            For Each rule As IValidationRule In item.Validator.Rules
                source.Validator.Rules.Add(rule)
            Next
        End Sub

        ''' <summary>
        ''' Adds the rules to the source from a collection of items
        ''' </summary>
        ''' <typeparam name="TSource">The type of the source object</typeparam>
        ''' <typeparam name="TItem">The type of items that have rules to be added to the source</typeparam>
        ''' <param name="source">The source object</param>
        ''' <param name="items">The collection of items</param>
        <System.Runtime.CompilerServices.Extension()>
        Public Sub AddRules(Of TSource As IValidate, TItem As IValidate)(ByVal source As TSource, ByVal items As IEnumerable(Of TItem))
            ' The items are enumerated once, here, so items added to the collection afterwards
            ' contribute no rules.
            For Each rule As IValidationRule In items.SelectMany(Function(x) x.Validator.Rules)
                source.Validator.Rules.Add(rule)
            Next
        End Sub

        ''' <summary>
        ''' Creates a rule for one property of this object and returns it so validators can be
        ''' chained onto it.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function RuleFor(Of TSource As IValidate, TProp)(source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, TProp))) As ITargetValidatorGroup(Of TSource, TProp)

            ' The rule is bound to this source instance, so it keeps checking this object even if
            ' it is later added to another validator.
            Dim rule As New ValidationRule(Of TSource, TProp)(source, propertyExpression)
            ' Rules run in the order they are added.
            source.Validator.Rules.Add(rule)

            Return rule

        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Function RuleForMany(Of TSource As IValidate, TSelected As IValidatable, TProp)(source As TSource, ByVal selector As Func(Of TSource, IEnumerable(Of TSelected)), propertyExpression As Expression(Of Func(Of TSelected, TProp))) As ITargetValidatorGroup(Of TSelected, TProp)

            'Extract the property name
            Dim propName As String = PropertyHelper.ExtractPropertyName(Of TSelected, TProp)(propertyExpression, True)
            ' Only a direct property of the selected item is allowed; reach deeper objects through
            ' the selector instead.
            If propName.Contains(".") Then
                Throw New ArgumentException("propertyExpression does not support nested properties. Use selector to retreive the final object for selection.")
            End If

            'Get the underlying function
            Dim propertyGetter As Func(Of TSelected, TProp) = propertyExpression.Compile

            ' The selector is wrapped rather than called now, so the collection is read again on
            ' every validation and items added later are still checked.
            Dim rule = New ManyValidationRule(Of TSelected, TProp)(Function() selector(source), propName, propertyGetter)
            source.Validator.Rules.Add(rule)
            Return rule

        End Function

        <System.Runtime.CompilerServices.Extension()>
        Public Sub ClearRules(Of T As IValidate)(source As T)
            ' This also removes rules that were added from other objects through AddRules.
            source.Validator.Rules.Clear()
        End Sub

        ''' <summary>
        ''' Validate the rules
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Validate(ByVal validator As IValidator) As IEnumerable(Of ValidationRuleResult)

            ' ToList runs every rule exactly once, now, so enumerating the results again does not
            ' re-run the rules.
            Return validator.Rules.Select(Function(x) x.Validate).ToList

        End Function

        ''' <summary>
        ''' Validate rules for a collection of validators
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function Validate(ByVal validators As IEnumerable(Of IValidate)) As IEnumerable(Of ValidationRuleResult)
            ' The results of all objects are returned as one flat list, with nothing marking which
            ' object each result came from.
            Return validators.SelectMany(Function(x) x.Validator.Validate).ToList
        End Function

        ''' <summary>
        ''' Checks if the validator has any rules that fail
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsValid(validator As IValidator) As Boolean
            ' Every rule runs, because Validate builds the full list before Any looks at it. A
            ' validator with no rules is valid.
            Return If(validator.Validate.Any(Function(x) Not x.IsValid), False, True)
        End Function

        ''' <summary>
        ''' Checks if all of the validators (and their rules) have any rules that fail
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function IsValid(validators As IEnumerable(Of IValidate)) As Boolean
            ' Stops at the first object that fails. An empty collection is valid.
            Return validators.All(Function(x) x.Validator.IsValid)
        End Function

        ''' <summary>
        ''' Appends a validator to the group. A following When or Unless with CurrentValidator
        ''' applies to this validator.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension()>
        Public Function WithValidator(Of TSource As IValidatable, TTarget)(group As ITargetValidatorGroup(Of TSource, TTarget), validator As ITargetValidator) As ITargetValidatorGroup(Of TSource, TTarget)
            group.Validators.Add(validator)
            Return group
        End Function

    End Module

End Namespace
