' Activates a child and navigates to it on every selection, so returning to a child loads it
' again; on deselection it deactivates the child and runs its navigate-from step.
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM

    Public MustInherit Class ChildHostNavigateOnEverySelectionPageViewModel(Of T) : Inherits ChildHostPageViewModelBase(Of T)

        Protected Overrides Sub ChildDeselected(child As T)
            Dim activatable = TryCast(child, IActivatable)
            If activatable IsNot Nothing Then activatable.IsActive = False
            ' This runs after IsActive is cleared, so the child is already inactive when it
            ' navigates away.
            TryCast(child, INavigateFrom)?.PerformNavigateFrom()

            'Nothing extra for now, it's automatically navigated away
        End Sub

        Protected Overrides Sub ChildSelected(child As T)
            Dim activatable = TryCast(child, IActivatable)
            If activatable IsNot Nothing Then activatable.IsActive = True

            NavigateToChild(child)
        End Sub

    End Class
End Namespace
