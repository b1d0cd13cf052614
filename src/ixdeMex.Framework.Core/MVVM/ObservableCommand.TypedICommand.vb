' Adapts the typed command interface to the untyped base by forwarding CanExecute and Execute to
' the base's Object overloads, with the parameter unchanged.
Namespace MVVM
    Partial Public Class ObservableCommand(Of TParameter)
        Inherits ObservableCommand
        Implements IObservableCommand(Of TParameter)

        Protected Overloads Function CanExecute(parameter As TParameter) As Boolean Implements ICommand(Of TParameter).CanExecute
            Return MyBase.CanExecute(parameter)
        End Function

        Protected Overloads Sub Execute(parameter As TParameter) Implements ICommand(Of TParameter).Execute
            MyBase.Execute(parameter)
        End Sub
    End Class
End Namespace
