' Activates and deactivates children as they are selected, but navigates to each child only the
' first time it is selected. Navigated children are remembered until this host itself closes. At
' that point each of them that implements INavigateFrom runs its navigate-from step, and the list
' is emptied so the next selection navigates again.
Imports System.Reactive
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM
    Public MustInherit Class ChildHostNavigateOnFirstSelectionPageViewModel(Of T) : Inherits ChildHostPageViewModelBase(Of T)

        Public Sub New()
            'Does not close itself when closing parent, only when closed itself
            Me.WhenClosed _
                .Subscribe(Sub() CloseNavigatedChildren()) _
                .DisposeWith(Me)
        End Sub

        ''' <summary>
        ''' Holds the children already navigated to. It is checked with Contains, so the equality of
        ''' T decides whether a child counts as already seen.
        ''' </summary>
        Private ReadOnly _NavigatedChildren As New List(Of T)

        Protected Overrides Sub ChildDeselected(child As T)
            Dim activatable = TryCast(child, IActivatable)
            If activatable IsNot Nothing Then activatable.IsActive = False
        End Sub

        Protected Overrides Sub ChildSelected(child As T)
            Dim activatable = TryCast(child, IActivatable)
            If activatable IsNot Nothing Then activatable.IsActive = True

            If Not _NavigatedChildren.Contains(child) Then
                _NavigatedChildren.Add(child)

                NavigateToChild(child)
            End If
        End Sub

        Private Sub CloseNavigatedChildren()
            For Each child In _NavigatedChildren.OfType(Of INavigateFrom)()
                child.PerformNavigateFrom()
            Next

            _NavigatedChildren.Clear()
        End Sub
    End Class
End Namespace
