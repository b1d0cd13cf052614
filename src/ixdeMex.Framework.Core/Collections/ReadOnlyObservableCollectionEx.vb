Imports System.Collections
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Collections
''' <summary>
''' Converts any IReadOnlyCollection(Of T) to a ReadOnlyObservableCollectionEx(Of T). This observablecollection is observable wrapper around an 
''' immutable collection. It's more lightweight than the built-in ObservableCollection(Of T). It does not correctly implement the IList implementation, 
''' as it is readonly, and, wraps an immutable collection that cannot be changed. This makes implementation of ObservableCollection(Of T) impossible. 
''' </summary>
Public Class ReadOnlyObservableCollectionEx(Of T)
    Implements IReadOnlyCollection(Of T)
    Implements INotifyCollectionChanged
    Implements INotifyPropertyChanged

    Private ReadOnly _Source As IReadOnlyCollection(Of T)

    Public Event CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Implements INotifyCollectionChanged.CollectionChanged
    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    Public Sub New(source As IReadOnlyCollection(Of T))
        If source Is Nothing Then
            Throw New ArgumentNullException(NameOf(source))
        End If
        _Source = source

        ' Events are forwarded only when the source raises them itself. An immutable source never
        ' raises a change.
        Dim changeCollection = TryCast(source, INotifyCollectionChanged)
        If changeCollection IsNot Nothing Then
            ' The sender is replaced with this wrapper. The source holds this handler, so the
            ' wrapper stays alive as long as the source does.
            AddHandler changeCollection.CollectionChanged, Sub(s, e) RaiseEvent CollectionChanged(Me, e)
        End If
        Dim changeProperty = TryCast(source, INotifyPropertyChanged)
        If changeProperty IsNot Nothing Then
            ' Forwarded the same way as collection changes, with this wrapper as the sender.
            AddHandler changeProperty.PropertyChanged, Sub(s, e) RaiseEvent PropertyChanged(Me, e)
        End If
    End Sub

    Public ReadOnly Property Count As Integer Implements IReadOnlyCollection(Of T).Count
        Get
            ' Count and enumeration are read live from the source on every call. Nothing is
            ' cached.
            Return _Source.Count
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
        Return _Source.GetEnumerator
    End Function

    Private Function NonGenericGetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return _Source.GetEnumerator
    End Function
End Class
End Namespace
