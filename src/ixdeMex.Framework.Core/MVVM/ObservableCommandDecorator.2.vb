' Wraps another observable command and forwards its scheduler, errors, state, status stream,
' execution and cancellation to it, so subclasses change behaviour by overriding only selected
' members. The typed decorator passes its parameter to the untyped members, which call the wrapped
' command. CanExecute is answered from the overridable IsEnabled rather than from the wrapped
' command, so a subclass that narrows IsEnabled also narrows CanExecute.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Windows.Input

Namespace MVVM
    Friend MustInherit Class ObservableCommandDecorator(Of TParameter)
        Inherits ObservableCommandDecorator
        Implements IObservableCommand(Of TParameter)

        Public Sub New(source As IObservableCommand(Of TParameter))
            MyBase.New(source)
        End Sub

        Protected Overloads Function CanExecute(parameter As TParameter) As Boolean Implements ICommand(Of TParameter).CanExecute
            Return MyBase.CanExecute(parameter)
        End Function

        Protected Overloads Sub Execute(parameter As TParameter) Implements ICommand(Of TParameter).Execute
            MyBase.Execute(parameter)
        End Sub

        Public Overloads Function ExecuteAsync(parameter As TParameter) As Task Implements IObservableCommand(Of TParameter).ExecuteAsync
            Return MyBase.ExecuteAsync(parameter)
        End Function
    End Class

    Partial Friend MustInherit Class ObservableCommandDecorator
        Inherits MVVM.DisposableViewModel
        Implements IObservableCommand

        ''' <summary>
        ''' Exposes the wrapped command's scheduler, so subclasses that observe changes on Scheduler
        ''' use the same scheduler as the wrapped command.
        ''' </summary>
        Public ReadOnly Property Scheduler As IScheduler Implements IObservableCommand.Scheduler
            Get
                Return _Source.Scheduler
            End Get
        End Property

        Public Overridable ReadOnly Property Errors As IObservable(Of Exception) Implements IObservableCommand.Errors
            Get
                Return _Source.Errors
            End Get
        End Property

        Public Overridable ReadOnly Property IsEnabled As Boolean Implements IObservableCommand.IsEnabled
            Get
                Return _Source.IsEnabled
            End Get
        End Property

        Public Overridable ReadOnly Property IsExecuting As Boolean Implements IObservableCommand.IsExecuting
            Get
                Return _Source.IsExecuting
            End Get
        End Property

        Protected Sub Execute(parameter As Object) Implements ICommand.Execute
            _Source.Execute(parameter)
        End Sub

        ''' <summary>
        ''' Ignores the parameter and reads the overridable IsEnabled, so an override of IsEnabled
        ''' decides what callers are told about execution.
        ''' </summary>
        Protected Overloads Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return IsEnabled
        End Function

        Protected Function ExecuteAsync(parameter As Object) As Task Implements IObservableCommand.ExecuteAsync
            Return _Source.ExecuteAsync(parameter)
        End Function

        ''' <summary>
        ''' Observers subscribe directly to the wrapped command's status stream; the decorator adds
        ''' no statuses of its own.
        ''' </summary>
        Public Function Subscribe(observer As IObserver(Of CommandStatus)) As IDisposable Implements IObservable(Of CommandStatus).Subscribe
            Return _Source.Subscribe(observer)
        End Function

        Public Sub Cancel() Implements IObservableCommand.Cancel
            _Source.Cancel()
        End Sub

        ''' <summary>
        ''' Keeps bindings on the decorator in step with the wrapped command by re-raising the same
        ''' property name; overrides can intercept specific names before passing the rest here.
        ''' </summary>
        Protected Overridable Sub OnSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            Me.RaisePropertyChanged(e.PropertyName)
        End Sub

        Protected Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub
    End Class
End Namespace
