' Extends BindableCollection so it owns its items: every item removed from it is disposed.
' Disposing the collection marks it disposed, clears it and disposes each item it held. Both
' constructors call Attach, so even items passed in at construction are covered.
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Namespace Collections
  Public Class DisposingCollection(Of T As IDisposable)
    Inherits BindableCollection(Of T)
    Implements ICancelable

    Public Sub New()
      Attach()
    End Sub

    Public Sub New(collection As IEnumerable(Of T))
      MyBase.New(collection)
      Attach()
    End Sub

#Region "ICancelable Implementation"

    Private _IsDisposed As Boolean

    Public ReadOnly Property IsDisposed As Boolean Implements ICancelable.IsDisposed
      Get
        Return _IsDisposed
      End Get
    End Property

#End Region

    Private Sub Attach()

      WhenAfterRemoveItem.Subscribe(Sub(x) x.Dispose())

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
      ' A second Dispose call does nothing.
      If IsDisposed Then Return

      _IsDisposed = True

      ' Items are copied first because ClearItems empties the list that would otherwise be
      ' enumerated.
      Dim itemList = Me.Items.ToList()

      ClearItems()

      For Each item As T In itemList
        item.Dispose()
      Next

    End Sub

  End Class
End Namespace
