' Lets an object hold a settable history navigator over items of type T.
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Namespace MVVM
Public Interface IHasHistoryNavigation(of T)

    Property History As IHistoryNavigation(Of T)

End Interface
End Namespace
