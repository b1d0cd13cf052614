Imports System.ComponentModel

Namespace MVVM

    ''' <summary>
    ''' Wraps a command so that it cannot be executed again while a run is in progress: it is
    ''' enabled only when the source is enabled and not executing.
    ''' </summary>
    Friend Class SingleExecutionObservableCommandDecorator
        Inherits ObservableCommandDecorator

        Friend Sub New(source As IObservableCommand)
            MyBase.New(source)
        End Sub

        Public Overrides ReadOnly Property IsEnabled As Boolean
            Get
                Return MyBase.IsEnabled AndAlso Not IsExecuting
            End Get
        End Property

        Protected Overrides Sub OnSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.OnSourcePropertyChanged(sender, e)
            If e.PropertyName = NameOf(IsExecuting) Then Me.RaisePropertyChanged(NameOf(IsEnabled))
            If e.PropertyName = NameOf(IsExecuting) OrElse e.PropertyName = NameOf(IsEnabled) Then RaiseCanExecuteChanged()
        End Sub

    End Class

End Namespace
