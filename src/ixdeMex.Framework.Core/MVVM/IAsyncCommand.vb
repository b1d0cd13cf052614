Imports System
Imports System.Windows.Input
Imports System.Threading.Tasks

Namespace MVVM

    ''' <summary>
    ''' represents an async version of the command interface
    ''' </summary>
    Public Interface IAsyncCommand
        Inherits ICommand

        ''' <summary>
        ''' executes the command using an async task pattern
        ''' </summary>
        ''' <returns></returns>
        Function ExecuteAsync(parameter As Object) As Task

    End Interface

End Namespace
