Namespace MVVM

    ''' <summary>
    ''' A simple command Interface for viewmodels
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IReactiveCommand(Of TParam, TResult)
        Inherits IObservableCommand(Of TResult)

        ''' <summary>
        ''' True when a run starts while none was running, False when the last running one ends.
        ''' </summary>
        ReadOnly Property WhenExecuting As IObservable(Of Boolean)
    End Interface

    ''' <summary>
    ''' Parameterless form, returned by ReactiveCommand.Create.
    ''' </summary>
    Public Interface IReactiveCommand
        Inherits IReactiveCommand(Of Global.System.Reactive.Unit, Global.System.Reactive.Unit)

    End Interface


End Namespace
