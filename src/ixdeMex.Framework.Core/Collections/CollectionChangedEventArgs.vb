' Gives a typed view over NotifyCollectionChangedEventArgs together with the collection that
' raised them. The action and indices pass straight through. Each read of NewItems or OldItems
' casts the untyped list into a new List, so changing the result does not touch the args. A
' missing list gives one shared empty list for the instance, created on first use.
Imports System.Collections.Specialized

Namespace Collections
    Public Class CollectionChangedEventArgs(Of TItem)
        Private ReadOnly _Args As NotifyCollectionChangedEventArgs
        Private ReadOnly _EmptyList As Lazy(Of List(Of TItem)) = _
            New Lazy(Of List(Of TItem))(Function() New List(Of TItem)())
        Private _Source As IEnumerable(Of TItem)

        Public Sub New(ByVal source As IEnumerable(Of TItem), _
                       ByVal args As NotifyCollectionChangedEventArgs)
            _Source = source
            _Args = args
        End Sub

        Public ReadOnly Property Source As IEnumerable(Of TItem)
            Get
                Return _Source
            End Get
        End Property

        Public ReadOnly Property Action As NotifyCollectionChangedAction
            Get
                Return _Args.Action
            End Get
        End Property

        Public ReadOnly Property NewItems As IList(Of TItem)
            Get
                ' NewItems and OldItems return the same empty instance, so anything added to it
                ' shows up in both.
                If _Args.NewItems Is Nothing Then Return _EmptyList.Value
                ' A new list is built on every read. An element that is not a TItem throws
                ' InvalidCastException here.
                Return _Args.NewItems.Cast(Of TItem)().ToList()
            End Get
        End Property

        Public ReadOnly Property NewStartingIndex As Integer
            Get
                ' This is -1 when the args carry no index, as for a Reset.
                Return _Args.NewStartingIndex
            End Get
        End Property

        Public ReadOnly Property OldItems As IList(Of TItem)
            Get
                If _Args.OldItems Is Nothing Then Return _EmptyList.Value
                Return _Args.OldItems.Cast(Of TItem)().ToList()
            End Get
        End Property

        Public ReadOnly Property OldStartingIndex As Integer
            Get
                Return _Args.OldStartingIndex
            End Get
        End Property
    End Class
End Namespace
