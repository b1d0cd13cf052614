' Exposes the untyped ObservableCommand with a typed parameter. Each typed CanExecute, Execute and
' ExecuteAsync forwards to the base implementation, and the ICommand(Of TParameter) members reach
' it through the protected overloads.
Namespace MVVM
Public Class ObservableCommand(Of TParameter)
  Inherits ObservableCommand
  Implements IObservableCommand(Of TParameter)

  Protected Overloads Function CanExecute(parameter As TParameter) As Boolean
    Return MyBase.CanExecute(parameter)
  End Function

  ''' <summary>
  ''' Explicit interface implementation, so callers of the typed interface pass through the
  ''' protected CanExecute.
  ''' </summary>
  Private Overloads Function ICommand_CanExecute(parameter As TParameter) As Boolean Implements ICommand(Of TParameter).CanExecute
    Return CanExecute(parameter)
  End Function

  Protected Overloads Sub Execute(parameter As TParameter)
    MyBase.Execute(parameter)
  End Sub

  Private Overloads Sub ICommand_Execute(parameter As TParameter) Implements ICommand(Of TParameter).Execute
    Execute(parameter)
  End Sub

  Public Overloads Function ExecuteAsync(parameter As TParameter) As Task
    Return MyBase.ExecuteAsync(parameter)
  End Function

End Class
End Namespace
