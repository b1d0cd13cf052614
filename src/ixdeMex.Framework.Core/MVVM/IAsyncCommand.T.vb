Imports System.Threading.Tasks

Namespace MVVM

    ''' <summary>
    ''' Typed async command; ExecuteAsync returns a Task the caller can await, unlike Execute.
    ''' </summary>
    Public Interface IAsyncCommand(Of TParameter)
        Inherits ICommand(Of TParameter)

        ''' <summary>
        ''' executes the command with a given parameter using an async task pattern
        ''' </summary>
        ''' <param name="parameter"></param>
        ''' <returns></returns>
        Function ExecuteAsync(parameter As TParameter) As Task

    End Interface

End Namespace
