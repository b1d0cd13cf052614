' Declares a command that takes no parameter, adding a parameterless ExecuteAsync that returns the
' command's result.
Imports System.Reactive

Namespace MVVM
Public Interface IReactiveCommand(Of T)
    Inherits IReactiveCommand(Of Unit, T)

    Overloads Function ExecuteAsync() As Task(Of T)
End Interface

Partial Public Class ReactiveCommand(Of TResult)
    Inherits ReactiveCommand(Of Unit, TResult)
    Implements IReactiveCommand(Of TResult)

End Class
End Namespace
