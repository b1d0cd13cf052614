Imports System
Imports System.ComponentModel
Imports System.Reactive.Concurrency
Imports System.Windows.Input

Namespace MVVM

    ''' <summary>
    ''' represents an observable version of the ICommand interface
    ''' </summary>
    Public Interface IObservableCommand
        Inherits ICommand,
                 IObservable(Of CommandStatus),
                 INotifyPropertyChanged,
                 IDisposable

        ''' <summary>
        ''' Scheduler used by the command. Status changes arrive through IObservable(Of
        ''' CommandStatus), and Cancel only attempts cancellation, so watch for Canceled.
        ''' </summary>
        ReadOnly Property Scheduler As IScheduler

        ''' <summary>
        ''' executes the command using an async task pattern
        ''' </summary>
        ''' <returns></returns>
        Function ExecuteAsync(parameter As Object) As Task

        ''' <summary>
        ''' attempts to cancel the running command
        ''' </summary>
        Sub Cancel()

        ''' <summary>
        ''' the exceptions of failed executions
        ''' </summary>
        ReadOnly Property Errors As IObservable(Of Exception)

        ReadOnly Property IsEnabled As Boolean

        ReadOnly Property IsExecuting As Boolean

    End Interface

End Namespace
