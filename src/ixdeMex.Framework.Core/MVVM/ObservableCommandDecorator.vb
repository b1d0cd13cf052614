' Base classes for wrapping an IObservableCommand, where every member forwards to the wrapped
' source so a subclass overrides only what it changes. The untyped base re-raises each source
' PropertyChanged as its own and answers CanExecute from the overridable IsEnabled. The generic
' class adds typed CanExecute, Execute and ExecuteAsync, which pass the parameter through the
' untyped base members on to the source.
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Threading.Tasks
Imports System.Windows.Input

Namespace MVVM
    Friend MustInherit Class ObservableCommandDecorator(Of TParameter)
        Inherits ObservableCommandDecorator
        Implements IObservableCommand(Of TParameter)

        Public Sub New(source As IObservableCommand(Of TParameter))
            MyBase.New(source)
        End Sub

        ''' <summary>
        ''' The typed parameter is passed on as an object, and the base answer then depends only on
        ''' IsEnabled.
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

    Friend MustInherit Class ObservableCommandDecorator
        Inherits DisposableViewModel
        Implements IObservableCommand

        Public Sub New(source As IObservableCommand)
            If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
            Me._Source = source
            ' Forwarding property changes lets bindings on the decorator, such as IsEnabled and
            ' IsExecuting, update when the source changes; a subclass can override the handler to
            ' filter or add notifications.
            AddHandler Me._Source.PropertyChanged, AddressOf OnSourcePropertyChanged
        End Sub

        ''' <summary>
        ''' In this class the event is raised only through RaiseCanExecuteChanged, not by source
        ''' property changes, so a subclass calls that method when its answer may change.
        ''' </summary>
        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        Protected Overridable Sub OnSourcePropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
            Me.RaisePropertyChanged(e.PropertyName)
        End Sub

        Protected Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub

        Private ReadOnly _Source As IObservableCommand
        Public ReadOnly Property Scheduler As IScheduler Implements IObservableCommand.Scheduler
            Get
                Return Me._Source.Scheduler
            End Get
        End Property
        Public Overridable ReadOnly Property Errors As IObservable(Of Exception) Implements IObservableCommand.Errors
            Get
                Return Me._Source.Errors
            End Get
        End Property
        Public Overridable ReadOnly Property IsEnabled As Boolean Implements IObservableCommand.IsEnabled
            Get
                Return Me._Source.IsEnabled
            End Get
        End Property
        Public Overridable ReadOnly Property IsExecuting As Boolean Implements IObservableCommand.IsExecuting
            Get
                Return Me._Source.IsExecuting
            End Get
        End Property
        Protected Sub Execute(parameter As Object)
            Me._Source.Execute(parameter)
        End Sub
        Private Sub ICommand_Execute(parameter As Object) Implements ICommand.Execute
            Me.Execute(parameter)
        End Sub
        ''' <summary>
        ''' The parameter is ignored, and the answer is IsEnabled, which a subclass can override to
        ''' add its own condition.
        ''' </summary>
        Protected Function CanExecute(parameter As Object) As Boolean
            Return Me.IsEnabled
        End Function
        Private Function ICommand_CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return Me.CanExecute(parameter)
        End Function
        Protected Function ExecuteAsync(parameter As Object) As Task
            Return Me._Source.ExecuteAsync(parameter)
        End Function
        Private Function IObservableCommand_ExecuteAsync(parameter As Object) As Task Implements IObservableCommand.ExecuteAsync
            Return Me.ExecuteAsync(parameter)
        End Function
        ''' <summary>
        ''' Observers subscribe straight to the source, so they receive its CommandStatus stream
        ''' unchanged.
        ''' </summary>
        Public Function Subscribe(observer As IObserver(Of CommandStatus)) As IDisposable Implements IObservableCommand.Subscribe
            Return Me._Source.Subscribe(observer)
        End Function
        Public Sub Cancel() Implements IObservableCommand.Cancel
            Me._Source.Cancel()
        End Sub
    End Class
End Namespace
