' Holds a collection of child page view models and keeps each child's Parent pointed at this page.
' It turns changes of SelectedChild into ChildDeselected and ChildSelected calls that derived
' classes implement, and they share NavigateToChild as a helper. Closing the page clears the
' selection, which deselects the current child.
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM
    Public MustInherit Class ChildHostPageViewModelBase(Of T) : Inherits PageViewModel
        Implements IChildHostPageViewModel(Of T)

        Public ReadOnly Property Children As New ObservableCollectionExtended(Of T) Implements IChildHostPageViewModel(Of T).Children

        ''' <summary>
        ''' This is declared after Children because field initializers run in order, and Children
        ''' must already exist. On every collection change the whole current collection is walked,
        ''' so each child implementing IHasParentPage gets Parent reassigned, not only the added
        ''' ones. Removed children keep their Parent.
        ''' </summary>
        Private ReadOnly _ChildrenSubscription As IDisposable = Children.ObserveCollectionChanges _
            .SelectMany(Function(x) DirectCast(x.Sender, IEnumerable).Cast(Of Object)) _
            .OfType(Of IHasParentPage) _
            .Subscribe(Sub(x) x.Parent = Me)

        Private _SelectedChild As T
        Public Property SelectedChild As T Implements IChildHostPageViewModel(Of T).SelectedChild
            Get
                Return _SelectedChild
            End Get
            Set(value As T)
                ' The child left is told first, then the child selected.
                Me.SetValue(_SelectedChild, value, Sub(oldChild, newChild)
                                                       If oldChild IsNot Nothing Then ChildDeselected(oldChild)
                                                       If newChild IsNot Nothing Then ChildSelected(newChild)
                                                   End Sub, NameOf(SelectedChild), False)
            End Set
        End Property

        Public Sub New()
            MyBase.New()

            'Clear selected child because it is no longer active
            Me.WhenClosed _
                .Subscribe(Sub() SelectedChild = Nothing) _
                .DisposeWith(Me)
        End Sub

        Private Sub CleanupChildren()
            For Each child In Children.OfType(Of IDisposable).ToList
                child.Dispose()
            Next
        End Sub

        Protected MustOverride Sub ChildSelected(child As T)
        Protected MustOverride Sub ChildDeselected(child As T)

        Protected Sub NavigateToChild(child As T)
            ' Children that do not implement INavigateTo are ignored; a failure of the child's
            ' OnNavigate becomes its notification.
            TryCast(child, INavigateTo)?.LoadNavigateNotify()
        End Sub
    End Class
End Namespace
