' Validation rules read a property value, run every attached validator on it, and record the
' outcome on the object's ErrorManager. ValidationRule checks one object through a property
' expression. ManyValidationRule checks each item that a getter supplies. Both wrap the value in a
' ValidationTarget and collect every result other than Success. They then clear the property's
' errors when nothing failed, or replace them with the collected messages. The result objects
' report the outcome to the caller. Validators run in the order of the shared Validators list, and
' callers fill that list before calling Validate.
Imports System.Collections.Generic
Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Utilities

Namespace Validation
Public MustInherit Class ValidationRuleBase(Of TValidatable As IValidatable, TProp)
    Implements ITargetValidatorGroup(Of TValidatable, TProp)
    Implements IValidationRule

    Private ReadOnly _Validators As List(Of ITargetValidator)
    Public ReadOnly Property Validators As IList(Of ITargetValidator) Implements ITargetValidatorGroup(Of TValidatable, TProp).Validators
        Get
            Return _Validators
        End Get
    End Property

    Public MustOverride Function Validate() As ValidationRuleResult Implements IValidationRule.Validate

    Protected Sub New()
        _Validators = New List(Of ITargetValidator)
    End Sub
End Class

Public Class ManyValidationRule(Of TValidatable As IValidatable, TProp)
    Inherits ValidationRuleBase(Of TValidatable, TProp)

    ''' <summary>
    ''' This getter is called on every Validate, so the rule checks the items that exist at that
    ''' moment.
    ''' </summary>
    Private ReadOnly _SourceGetter As Func(Of IEnumerable(Of TValidatable))
    Private ReadOnly _PropertyName As String
    Private ReadOnly _ValueGetter As Func(Of TValidatable, TProp)

    Public Sub New(sourceGetter As Func(Of IEnumerable(Of TValidatable)), propertyName As String, valueGetter As Func(Of TValidatable, TProp))
        If sourceGetter Is Nothing Then Throw New ArgumentNullException(NameOf(sourceGetter))

        If String.IsNullOrEmpty(propertyName) Then Throw New ArgumentException("cannot be null or empty", NameOf(propertyName))
        If valueGetter Is Nothing Then Throw New ArgumentNullException(NameOf(valueGetter))
        _SourceGetter = sourceGetter
        _PropertyName = propertyName
        _ValueGetter = valueGetter
    End Sub

    Public Overrides Function Validate() As ValidationRuleResult
        Dim source = _SourceGetter.Invoke
        ' A Nothing source is accepted at construction and only fails when Validate runs.
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
        Dim results = New List(Of ValidationRuleResult)
        For Each validatable In source
            Dim val = _ValueGetter.Invoke(validatable)
            Dim target = New ValidationTarget(CType(validatable, IValidatable), _PropertyName, CType(val, Object))

            '' Execute all validators
            Dim innerResults = New List(Of ValidationResult)
            For Each validator In Validators
                Dim vResult = validator.Validate(target)
                If vResult IsNot ValidationResult.Success Then innerResults.Add(vResult)
            Next
            Dim ruleResult As New TargetValidationRuleResult(target, innerResults)
            ' Errors for the property are replaced on each run rather than accumulated, so an item
            ' that now passes loses its earlier messages.
            If ruleResult.IsValid Then
                validatable.ErrorManager.ClearErrors(_PropertyName)
            Else
                Dim errorMessages = innerResults.Select(Function(x) x.ErrorMessage).ToArray
                '' Set Error Manager
                validatable.ErrorManager.SetErrors(_PropertyName, errorMessages)
            End If
            results.Add(ruleResult)
        Next
        ' The aggregate holds one result per item in source order; an empty source gives an empty
        ' aggregate.
        Dim container As New AggregateValidationRuleResult(results)
        Return container
    End Function
End Class

Public Class ValidationRule(Of TValidatable As IValidatable, TProp)
    Inherits ValidationRuleBase(Of TValidatable, TProp)

    Private ReadOnly _Source As TValidatable
    Private ReadOnly _PropertyExpression As Expression(Of Func(Of TValidatable, TProp))
    Private ReadOnly _PropertyPath As String
    Private ReadOnly _IsNestedProperty As Boolean
    Private ReadOnly _PropertyName As String
    Private ReadOnly _ValueGetter As Func(Of TValidatable, TProp)

    Public Sub New(source As TValidatable, propertyExpression As Expression(Of Func(Of TValidatable, TProp)))
        If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
        If propertyExpression Is Nothing Then Throw New ArgumentNullException(NameOf(propertyExpression))
        _Source = source
        _PropertyExpression = propertyExpression
        _PropertyPath = PropertyHelper.ExtractPropertyName(propertyExpression, True)
        _IsNestedProperty = _PropertyPath.Contains(".")
        ' A path containing a dot, such as "Address.Street", marks the property as nested, and
        ' "Street" becomes the name.
        _PropertyName = If(_IsNestedProperty, _PropertyPath.Split("."c).Last, _PropertyPath)
        ' The expression is compiled once here, so Validate only invokes the delegate.
        _ValueGetter = propertyExpression.Compile
    End Sub

    Public Overrides Function Validate() As ValidationRuleResult
        ' The value is always read starting from the root object, even for a nested path.
        Dim val = _ValueGetter.Invoke(_Source)

        Dim target As IValidatable = CType(_Source, IValidatable)
        Dim targetPropertyPath As String = _PropertyPath
        If _IsNestedProperty Then
            ' For a nested path, errors are recorded on the object that owns the last property,
            ' under the name PropertyHelper reports for it. That object must implement
            ' IValidatable, otherwise validation throws.
            Dim propertyTarget = PropertyHelper.ExtractLastPropertyTarget(_Source, _PropertyExpression)
            If Not TypeOf (propertyTarget.Target) Is IValidatable Then
                Throw New ValidationException("Validation Target must implement IValidatable")
            Else
                target = CType(propertyTarget.Target, IValidatable)
                targetPropertyPath = propertyTarget.PropertyName
            End If
        End If

        Dim ValidationTarget = New ValidationTarget(target, targetPropertyPath, CType(val, Object))

        ' Execute all validators
        Dim innerResults = New List(Of ValidationResult)
        For Each validator In Validators
            Dim vResult = validator.Validate(ValidationTarget)
            If vResult IsNot ValidationResult.Success Then innerResults.Add(vResult)
        Next

        Dim ruleResult As New TargetValidationRuleResult(ValidationTarget, innerResults)
        If ruleResult.IsValid Then
            ' A valid result clears any messages left from an earlier run on the same target and
            ' path.
            target.ErrorManager.ClearErrors(targetPropertyPath)
            Return ruleResult
        End If

        Dim errorMessages = innerResults.Select(Function(x) x.ErrorMessage).ToArray
        '' Set Error Manager
        target.ErrorManager.SetErrors(targetPropertyPath, errorMessages)
        Return ruleResult
    End Function
End Class
End Namespace
