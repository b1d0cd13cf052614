' Wraps an observable cache and adds TotalItems, a count fixed at construction and separate from
' Count, which reports only what the wrapped cache holds.
Imports DynamicData

Namespace Reactive
	Friend Class PaginatedObservableCache(Of TObject, TKey)
		Inherits ObservableCacheDecorator(Of TObject, TKey)
		Implements IPaginatedObservableCache(Of TObject, TKey)

		''' <summary>
		''' Assigned only in the constructor and never changed afterwards.
		''' </summary>
		Private _TotalItems As Integer

		Sub New(source As IObservableCache(Of TObject, TKey), totalItems As Integer)
			MyBase.New(source)
			_TotalItems = totalItems
		End Sub

		Public ReadOnly Property TotalItems As Integer Implements IPaginatedObservableCache(Of TObject, TKey).TotalItems
			Get
				Return _TotalItems
			End Get
		End Property

	End Class
End Namespace
