Imports ixdeMex.Framework.Core.Reactive

Namespace MVVM
''' <summary>
''' View state is stored per type. ViewProperties is keyed by Type, so it holds at most one value
''' for each type. WhenViewPropertyChanged emits on initialization as well as on change.
''' ValidateView reports validity as an observable Boolean over rule results that pass the
''' predicate.
''' </summary>
Public Interface IFieldView

    ''' <summary>
    ''' Gets a dictionary that contains the current view properies.
    ''' Method <see cref="Reset">Reset</see>  can be used to clear all.
    ''' </summary>
    ReadOnly Property ViewProperties() As IDictionary(Of Type, Object)

    ''' <summary>
    ''' Golds the value of given type if found in <see cref="ViewProperties">ViewProperties</see>.
    ''' </summary>
    Function GetViewPropertyValue(Of T)() As T

    ''' <summary>
    ''' Sets a value to <see cref="ViewProperties">ViewProperties</see>.
    ''' </summary>
    Sub SetViewPropertyValue(Of T)(value As T)

    ''' <summary>
    ''' Clears the target <see cref="ViewProperties">ViewProperties</see>.
    ''' </summary>
    Sub ClearPropertyValue(Of T)()

    ''' <summary>
    ''' Observes the value of a view property when value is changed or initialized.
    ''' </summary>
    Function WhenViewPropertyChanged(Of T)() As IObservable(Of T)

    ''' <summary>
    ''' Recsets the view, that is resetting all view properties setting back to its default state.
    ''' </summary>
    Sub Reset()

    ''' <summary>
    ''' Tracks validation result status of this view.
    ''' </summary>
    Function ValidateView(ByVal predicate As Func(Of Validation.ValidationRuleResult, Boolean)) As IObservable(Of Boolean)

End Interface
End Namespace
