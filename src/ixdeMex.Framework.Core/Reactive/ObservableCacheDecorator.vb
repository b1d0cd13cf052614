' Abstract wrapper around an existing DynamicData observable cache. It forwards every cache member
' (keys, items, counts, lookups, watches, connections and previews) unchanged to that cache, so a
' subclass can add members without reimplementing the cache. The decorator owns the wrapped cache:
' disposing the decorator disposes the source as well.
Imports DynamicData

Namespace Reactive


	Friend MustInherit Class ObservableCacheDecorator(Of TObject, TKey)
		Implements IObservableCache(Of TObject, TKey)

		Private ReadOnly _Source As IObservableCache(Of TObject, TKey)
		Private _IsDisposed As Boolean

		Public Sub New(source As IObservableCache(Of TObject, TKey))
			' Rejecting Nothing here means every forwarding member can call _Source without a
			' check.
			If (source Is Nothing) Then Throw New ArgumentNullException(NameOf(source))
			_Source = source
		End Sub

		Public ReadOnly Property Keys As IEnumerable(Of TKey) Implements IObservableCache(Of TObject, TKey).Keys
			Get
				Return _Source.Keys
			End Get
		End Property

		Public ReadOnly Property Items As IEnumerable(Of TObject) Implements IObservableCache(Of TObject, TKey).Items
			Get
				Return _Source.Items
			End Get
		End Property

		Public ReadOnly Property KeyValues As IEnumerable(Of KeyValuePair(Of TKey, TObject)) Implements IObservableCache(Of TObject, TKey).KeyValues
			Get
				Return _Source.KeyValues
			End Get
		End Property

		Public ReadOnly Property Count As Integer Implements IObservableCache(Of TObject, TKey).Count
			Get
				Return _Source.Count
			End Get
		End Property

		ReadOnly Property CountChanged As IObservable(Of Integer) Implements IConnectableCache(Of TObject, TKey).CountChanged
			Get
				Return _Source.CountChanged
			End Get
		End Property

		Public Function Lookup(key As TKey) As Kernel.Optional(Of TObject) Implements IObservableCache(Of TObject, TKey).Lookup
			Return _Source.Lookup(key)
		End Function

		Public Function Watch(key As TKey) As IObservable(Of Change(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Watch
			Return _Source.Watch(key)
		End Function

		''' <summary>
		''' Both the predicate and the empty-change-set flag pass straight through, so the defaults
		''' match what callers would get from the source.
		''' </summary>
		Public Function Connect(Optional predicate As Func(Of TObject, Boolean) = Nothing, Optional suppressEmptyChangeSets As Boolean = True) As IObservable(Of IChangeSet(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Connect
			Return _Source.Connect(predicate, suppressEmptyChangeSets)
		End Function

		Public Function Preview(Optional predicate As Func(Of TObject, Boolean) = Nothing) As IObservable(Of IChangeSet(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Preview
			Return _Source.Preview(predicate)
		End Function

		''' <summary>
		''' The _IsDisposed check makes a repeated Dispose dispose the source only once; with
		''' disposing False the source is left alone.
		''' </summary>
		Protected Overridable Sub Dispose(disposing As Boolean)
			If Not _IsDisposed Then
				If disposing Then
					_Source.Dispose()
				End If
			End If

			' Set even when disposing is False, so a later Dispose(True) will not dispose the
			' source.
			_IsDisposed = True
		End Sub

		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in 'Dispose(disposing As Boolean)' method
			Dispose(True)
		End Sub
	End Class

End Namespace
