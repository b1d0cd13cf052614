' Edits an IList by index for a generic item-manager interface. New items come from a factory that
' is given the source item, or Nothing when that item is not a T. Without a factory, T's
' parameterless constructor is used. Removed items of a disposable T are disposed.
Imports System.Reflection

Namespace MVVM

	Public Class CollectionItemManager(Of T)
		Implements ICollectionItemManager

		Private ReadOnly _Collection As IList(Of T)
		Private ReadOnly _Factory As Func(Of T, T)
		Private ReadOnly _IsDisposable As Boolean

		Public Sub New(collection As IList(Of T),
						Optional factory As Func(Of T, T) = Nothing)
			If collection Is Nothing Then
				Throw New ArgumentNullException("collection")
			End If
			_Collection = collection

			Dim itemType = GetType(T)
			If factory Is Nothing Then
				Dim constructor = itemType.GetConstructor(Type.EmptyTypes)
				If constructor Is Nothing Then
					Throw New ArgumentException("factory must be used if the item does not have a default constructor")
				End If
				' Relaxed delegate conversion lets this lambda drop the Func's argument, so the
				' default factory ignores the source item.
				factory = Function() DirectCast(constructor.Invoke(Nothing), T)
			End If
			_Factory = factory
			' Decided once from T, so disposal in RemoveItem applies only when T itself implements
			' IDisposable.
			_IsDisposable = GetType(IDisposable).IsAssignableFrom(itemType)
		End Sub

		Public Function CanAddItem(sourceItem As Object) As Boolean Implements ICollectionItemManager.CanAddItem
			Return TypeOf sourceItem Is T
		End Function

		Public Function AddItem(index As Integer, sourceItem As Object) As Object Implements ICollectionItemManager.AddItem
			Dim source As T = Nothing
			' A source of another type is not rejected; the factory just receives Nothing.
			If TypeOf sourceItem Is T Then
				source = DirectCast(sourceItem, T)
			End If
			Dim item = _Factory.Invoke(source)
			_Collection.Insert(index, item)
			Return item
		End Function

		Public Sub MoveItem(fromIndex As Integer,
						 toIndex As Integer) Implements ICollectionItemManager.MoveItem
			' toIndex refers to the list after removal: moving index 0 to 2 in [a, b, c] gives [b,
			' c, a].
			Dim item = _Collection(fromIndex)
			_Collection.RemoveAt(fromIndex)
			_Collection.Insert(toIndex, item)
		End Sub

		Public Sub RemoveItem(index As Integer) Implements ICollectionItemManager.RemoveItem
			' The item is read before RemoveAt, while the index is still valid, and disposed only
			' after it has left the collection.
			Dim item As IDisposable = Nothing
			If _IsDisposable Then
				item = CType(_Collection(index), IDisposable)
			End If
			_Collection.RemoveAt(index)
			If item IsNot Nothing Then
				item.Dispose()
			End If
		End Sub

	End Class

	Public Module CollectionItemManagerExtensions

		<Runtime.CompilerServices.Extension>
		Public Function CreateItemManager(Of T)(source As IList(Of T),
												Optional factory As Func(Of T, T) = Nothing) As CollectionItemManager(Of T)
			Return New CollectionItemManager(Of T)(source, factory)
		End Function

	End Module
End Namespace
