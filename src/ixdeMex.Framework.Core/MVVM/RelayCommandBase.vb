Imports System.ComponentModel
Imports System.Linq.Expressions
Imports System.Windows.Input

Namespace MVVM

    ''' <summary>
    ''' Base of RelayCommand: runs its execute delegate, raises CanExecuteChanged when an observed
    ''' property changes, and hands a failure of the delegate to the error handler if one is set
    ''' (without one, the returned task faults).
    ''' </summary>
    Public MustInherit Class RelayCommandBase
        Implements ICommand

        Private ReadOnly _Execute As Func(Of Object, Task)
        Private ReadOnly _CanExecute As Func(Of Object, Boolean)
        Private ReadOnly _Observer As PropertyChangedObserver
        Private _OnError As Action(Of Exception)

        Protected Sub New(Optional execute As Func(Of Object, Task) = Nothing, Optional canExecute As Func(Of Object, Boolean) = Nothing)
            _Execute = execute
            _CanExecute = canExecute
            _Observer = New PropertyChangedObserver(AddressOf RaiseCanExecuteChanged)
        End Sub

        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return _CanExecute Is Nothing OrElse _CanExecute(parameter)
        End Function

        Public Async Function Execute(parameter As Object) As Task
            If _Execute Is Nothing Then Return
            Try
                Await _Execute(parameter)
            Catch ex As Exception When _OnError IsNot Nothing
                _OnError(ex)
            End Try
        End Function

        Private Async Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            Await Execute(parameter)
        End Sub

        ''' <summary>
        ''' Takes () =&gt; owner.Property; a change of that property on owner raises CanExecuteChanged.
        ''' </summary>
        Protected Sub ObservesPropertyInternal(Of T)(propertyExpression As Expression(Of Func(Of T)))
            Dim member = DirectCast(propertyExpression.Body, MemberExpression)
            Dim owner = Expression.Lambda(member.Expression).Compile().DynamicInvoke()
            _Observer.Observe(DirectCast(owner, INotifyPropertyChanged), member.Member.Name)
        End Sub

        Protected Sub OnErrorInternal(method As Action(Of Exception))
            _OnError = method
        End Sub

    End Class

End Namespace
