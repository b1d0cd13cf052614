' Validates a group of items drawn from a source object. Each Validate call asks the provider for
' the current items, runs each item's validator and flattens all results into one aggregate
' result.
Namespace Validation

	Public Class AggregateValidationRule
		Implements IValidationRule

		Private ReadOnly _Source As IValidate
		Private ReadOnly _ItemProvider As Func(Of IValidate, IEnumerable(Of IValidate))

		Public Sub New(source As IValidate, itemProvider As Func(Of IValidate, IEnumerable(Of IValidate)))
			If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
			If itemProvider Is Nothing Then Throw New ArgumentNullException(NameOf(itemProvider))

			_Source = source
			_ItemProvider = itemProvider
		End Sub

		Public Function Validate() As ValidationRuleResult Implements IValidationRule.Validate
			' The provider runs on every call, so items added or removed since the last call are
			' picked up.
			Dim items = _ItemProvider(_Source)
			' A provider that returns Nothing makes Validate throw; an empty sequence yields an
			' aggregate with no results.
			If items Is Nothing Then Throw New ArgumentNullException(NameOf(items))

			Return New AggregateValidationRuleResult(
						 items.SelectMany(Function(x) x.Validator.Validate()).ToList()
					 )
		End Function
	End Class

End Namespace
