' Typed form of the permission decorator. It hands the command and the required permission to the
' untyped base, and maps its typed CanExecute, Execute and ExecuteAsync onto the base members, so
' typed and untyped interface calls end in the same code.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Threading.Tasks

Namespace MVVM
    Friend Class PermissionObservableCommandDecorator(Of TParameter)
        Inherits PermissionObservableCommandDecorator
        Implements IPermissionObservableCommand(Of TParameter)

        Friend Sub New(source As IObservableCommand(Of TParameter), requiredPermission As IPermissionRequired)
            MyBase.New(source, requiredPermission)
        End Sub

        ''' <summary>
        ''' Gives the same answer the base gives for this parameter passed as an object.
        ''' </summary>
        Protected Overloads Function CanExecute(parameter As TParameter) As Boolean
            Return MyBase.CanExecute(parameter)
        End Function
        Private Function ICommand_CanExecute(parameter As TParameter) As Boolean Implements ICommand(Of TParameter).CanExecute
            Return Me.CanExecute(parameter)
        End Function

        Protected Overloads Sub Execute(parameter As TParameter)
            MyBase.Execute(parameter)
        End Sub
        Private Sub ICommand_Execute(parameter As TParameter) Implements ICommand(Of TParameter).Execute
            Me.Execute(parameter)
        End Sub

        Public Overloads Function ExecuteAsync(parameter As TParameter) As Task Implements IObservableCommand(Of TParameter).ExecuteAsync
            Return MyBase.ExecuteAsync(parameter)
        End Function
    End Class

End Namespace
