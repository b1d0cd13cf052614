' A validation rule that asks a provider function for the item to check, passing it the source,
' and then runs that item's own validator. The constructor rejects a missing source or provider.
' AllowNullItem decides whether a null item throws or is passed on.
Namespace Validation
Public Class DelegateValidationRule : Implements IValidationRule

    Public Sub New(source As IValidate, itemProvider As Func(Of IValidate, IValidate), allowNullItem As Boolean)
        If source Is Nothing Then Throw New ArgumentNullException("source")
        If itemProvider Is Nothing Then Throw New ArgumentNullException("itemProvider")
        _Source = source
        _ItemProvider = itemProvider
        _AllowNullItem = allowNullItem
    End Sub

    Private ReadOnly _Source As IValidate
    Private ReadOnly _ItemProvider As Func(Of IValidate, IValidate)
    Private _AllowNullItem As Boolean
    Public ReadOnly Property AllowNullItem As Boolean
        Get
            Return _AllowNullItem
        End Get
    End Property

    Public Function Validate() As ValidationRuleResult Implements IValidationRule.Validate

        ' The provider is called again on each Validate call, so the item checked can differ from
        ' one call to the next.
        Dim item = _ItemProvider.Invoke(_Source)
        ' A null item is rejected here unless AllowNullItem is set; an allowed null item passes.
        If Not Me.AllowNullItem AndAlso item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If

        ' When a null item is allowed, the null-conditional passes Nothing to
        ' AggregateValidationRuleResult instead of calling a validator.
        Return New AggregateValidationRuleResult(item?.Validator.Validate())

    End Function

End Class
End Namespace
