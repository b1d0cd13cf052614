Imports System
Imports System.Reactive.Concurrency


Namespace MVVM

    ''' <summary>
    ''' represents a parameterized version of the IObservableCommand
    ''' </summary>
    Public Interface IObservableCommand(Of TParameter)
        Inherits ICommand(Of TParameter),
                 IObservableCommand

        ''' <summary>
        ''' executes the command with a given parameter
        ''' </summary>
        ''' <param name="parameter">parameter passed to the command</param>
        ''' <returns></returns>
        Shadows Function ExecuteAsync(parameter As TParameter) As Task

    End Interface

End Namespace
