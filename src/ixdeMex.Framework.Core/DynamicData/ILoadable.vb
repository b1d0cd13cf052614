' Defines the three load states and an interface that exposes a stream of state changes.
Imports ixdeMex.Framework.Core
Imports System.Reactive

Namespace Global.DynamicData
Public Enum LoadableState
    Loading
    Loaded
    [Error]
End Enum

Public Interface ILoadable

    Function WhenStateChanged() As IObservable(Of LoadableState)
End Interface
End Namespace
