' Defines history navigation as a disposable pair of back and forward commands, plus a holder
' interface through which a view model exposes one.
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Events
Imports DynamicData.Binding

Namespace MVVM
Public Interface IBackForwardNavigation : Inherits IDisposable

    ReadOnly Property BackCommand() As IObservableCommand

    ReadOnly Property ForwardCommand() As IObservableCommand

End Interface

Public Interface IHasBackForwardNavigation

    Property History() As IBackForwardNavigation

End Interface
End Namespace
