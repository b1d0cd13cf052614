' Extends DynamicData's ObservableCollectionExtended with Rx streams that report each item just
' before and just after it is inserted or removed. Every mutation override pushes the affected
' item through Update, which reaches a subject only once reading the matching When property has
' created its Lazy. Until then nothing is pushed, so subscribers see only changes made after they
' subscribe. The class also implements IBindableObject by forwarding property-change requests to
' the base notification.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports DynamicData
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.MVVM

Namespace Collections
  Public Class ReactiveCollection(Of T)
    Inherits ObservableCollectionExtended(Of T)
    Implements IBindableObject

    Public Sub New()
      MyBase.New()
    End Sub

    Public Sub New(collection As IEnumerable(Of T))
      MyBase.New()
      ' Items loaded here reach no subscriber, because no subject can have been created yet.
      MyBase.Load(collection)
    End Sub

#Region "Item property changed events"
    ''' <summary>
    ''' Each subject is created on the first read of its When property. AsObservable hides the
    ''' subject, so subscribers cannot push items into it.
    ''' </summary>
    Private ReadOnly _BeforeInsertItem As New Lazy(Of Subjects.Subject(Of T))(Function() New Subjects.Subject(Of T))
    Private ReadOnly _AfterInsertItem As New Lazy(Of Subjects.Subject(Of T))(Function() New Subjects.Subject(Of T))
    Private ReadOnly _BeforeRemoveItem As New Lazy(Of Subjects.Subject(Of T))(Function() New Subjects.Subject(Of T))
    Private ReadOnly _AfterRemoveItem As New Lazy(Of Subjects.Subject(Of T))(Function() New Subjects.Subject(Of T))

    Public ReadOnly Property WhenBeforeInsertItem As IObservable(Of T)
      Get
        Return _BeforeInsertItem.Value.AsObservable()
      End Get
    End Property

    Public ReadOnly Property WhenAfterInsertItem As IObservable(Of T)
      Get
        Return _AfterInsertItem.Value.AsObservable()
      End Get
    End Property

    Public ReadOnly Property WhenBeforeRemoveItem As IObservable(Of T)
      Get
        Return _BeforeRemoveItem.Value.AsObservable()
      End Get
    End Property

    Public ReadOnly Property WhenAfterRemoveItem As IObservable(Of T)
      Get
        Return _AfterRemoveItem.Value.AsObservable()
      End Get
    End Property

    ''' <summary>
    ''' Checking IsValueCreated avoids creating a subject just to push into it when nobody has asked
    ''' for that stream.
    ''' </summary>
    Private Sub Update(ByVal lazySubject As Lazy(Of Subjects.Subject(Of T)), ByVal index As Int32, ByVal item As T)
      If lazySubject.IsValueCreated Then
        lazySubject.Value.OnNext(item)
      End If
    End Sub

    Protected Overrides Sub InsertItem(index As Integer, item As T)
      Me.Update(_BeforeInsertItem, index, item)
      MyBase.InsertItem(index, item)
      Me.Update(_AfterInsertItem, index, item)
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
      Dim item As T = Me.Items(index)
      Me.Update(_BeforeRemoveItem, index, item)
      MyBase.RemoveItem(index)
      Me.Update(_AfterRemoveItem, index, item)
    End Sub

    ''' <summary>
    ''' A replacement is reported as an insert of the new item plus a removal of the old one. Both
    ''' before notifications come ahead of the base call, and the after notifications follow in
    ''' reverse order.
    ''' </summary>
    Protected Overrides Sub SetItem(index As Integer, item As T)
      Dim previous As T = Me.Items(index)
      Me.Update(_BeforeInsertItem, index, item)
      Me.Update(_BeforeRemoveItem, index, previous)
      MyBase.SetItem(index, item)
      Me.Update(_AfterRemoveItem, index, previous)
      Me.Update(_AfterInsertItem, index, item)
    End Sub

    ''' <summary>
    ''' Items are copied first because the base call empties the collection before the after
    ''' notifications run. An empty collection returns without calling the base method at all.
    ''' </summary>
    Protected Overrides Sub ClearItems()
      If Me.Count = 0 Then Return
      Dim snapshot As List(Of T) = Me.ToList()
      For i = 0 To snapshot.Count - 1
        Me.Update(_BeforeRemoveItem, i, snapshot(i))
      Next
      MyBase.ClearItems()
      For i = 0 To snapshot.Count - 1
        Me.Update(_AfterRemoveItem, i, snapshot(i))
      Next
    End Sub
#End Region

    ''' <summary>
    ''' Private, so it is reachable only through the IBindableObject interface.
    ''' </summary>
    Private Sub RaiseNotifyPropertyChanged(args As PropertyChangedEventArgs) Implements IBindableObject.RaisePropertyChanged
      MyBase.OnPropertyChanged(args)
    End Sub
  End Class
End Namespace
