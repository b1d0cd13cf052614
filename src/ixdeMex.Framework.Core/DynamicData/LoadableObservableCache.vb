' Wraps a change-set stream in a DynamicData observable cache and exposes it as a loadable cache.
' The constructor turns the source into a cache once, through AsObservableCache. Each
' IObservableCache and IConnectableCache member (keys, items, key-value pairs, count, Lookup,
' Watch, Connect and Preview) forwards to that single inner cache, so all consumers share one copy
' of the state. Dispose releases the inner cache, and members called after that act on a disposed
' cache.
Imports ixdeMex.Framework.Core
Imports System.Collections.Generic
Imports System.Reactive.Disposables
Imports System.Linq
Imports ixdeMex.Framework.Core.Reactive

Namespace Global.DynamicData
Public Class LoadableObservableCache(Of TObject, TKey)
    Implements ILoadableObservableCache(Of TObject, TKey)

    ''' <summary>
    ''' Built once in the constructor and owned by this instance; Dispose releases it.
    ''' </summary>
    Private ReadOnly _Cache As IObservableCache(Of TObject, TKey)

    Public Sub New(source As IObservable(Of IChangeSet(Of TObject, TKey)))
        ' A null source is rejected up front with an ArgumentNullException that names the
        ' parameter.
        If source Is Nothing Then
            Throw New ArgumentNullException("source")
        End If

        ' True is DynamicData's applyLocking flag. With it set, updates arriving from the source
        ' and reads made through this wrapper are synchronized on the cache's lock.
        Me._Cache = source.AsObservableCache(True)
    End Sub


    Public ReadOnly Property Keys As IEnumerable(Of TKey) Implements IObservableCache(Of TObject, TKey).Keys
        Get
            Return Me._Cache.Keys
        End Get
    End Property


    Public ReadOnly Property Items As IEnumerable(Of TObject) Implements IObservableCache(Of TObject, TKey).Items
        Get
            Return Me._Cache.Items
        End Get
    End Property


    Public ReadOnly Property KeyValues As IEnumerable(Of KeyValuePair(Of TKey, TObject)) Implements IObservableCache(Of TObject, TKey).KeyValues
        Get
            Return Me._Cache.KeyValues
        End Get
    End Property


    Public ReadOnly Property Count As Integer Implements IObservableCache(Of TObject, TKey).Count
        Get
            Return Me._Cache.Count
        End Get
    End Property


    Public ReadOnly Property CountChanged As System.IObservable(Of Integer) Implements IConnectableCache(Of TObject, TKey).CountChanged
        Get
            Return Me._Cache.CountChanged
        End Get
    End Property


    Public Function Lookup(key As TKey) As DynamicData.Kernel.Optional(Of TObject) Implements IObservableCache(Of TObject, TKey).Lookup
        Return Me._Cache.Lookup(key)
    End Function


    Public Function Watch(key As TKey) As IObservable(Of Change(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Watch
        Return Me._Cache.Watch(key)
    End Function


    ''' <summary>
    ''' Both defaults pass straight through. A null predicate applies no filter, and empty change
    ''' sets are suppressed unless the caller passes False.
    ''' </summary>
    Public Function Connect(Optional predicate As Func(Of TObject, Boolean) = Nothing, Optional suppressEmptyChangeSets As Boolean = True) As System.IObservable(Of IChangeSet(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Connect
        Return Me._Cache.Connect(predicate, suppressEmptyChangeSets)
    End Function


    ''' <summary>
    ''' Unlike Connect, Preview emits each change set before it is applied to the inner cache.
    ''' </summary>
    Public Function Preview(Optional predicate As Func(Of TObject, Boolean) = Nothing) As System.IObservable(Of IChangeSet(Of TObject, TKey)) Implements IConnectableCache(Of TObject, TKey).Preview
        Return Me._Cache.Preview(predicate)
    End Function

    Public Function WhenStateChanged() As System.IObservable(Of LoadableState) Implements ILoadable.WhenStateChanged
        Throw New NotImplementedException()
    End Function


    ''' <summary>
    ''' Disposing the inner cache also ends its subscription to the source that was passed to the
    ''' constructor.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Me._Cache.Dispose()
    End Sub
End Class
End Namespace
