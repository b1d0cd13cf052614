Imports System
Imports System.Windows.Input


Namespace MVVM

    ''' <summary>
    ''' represents an union between parameterized ICommand
    ''' </summary>
    Public Interface ICommand(Of TParameter)
        Inherits ICommand

        ''' <summary>
        ''' executes the command with a given parameter
        ''' </summary>
        ''' <param name="parameter">parameter</param>
        Shadows Sub Execute(parameter As TParameter)

        ''' <summary>
        ''' determines whether the command can execute
        ''' </summary>
        ''' <param name="parameter">parameter</param>
        ''' <returns></returns>
        Overloads Function CanExecute(parameter As TParameter) As Boolean

    End Interface

End Namespace
