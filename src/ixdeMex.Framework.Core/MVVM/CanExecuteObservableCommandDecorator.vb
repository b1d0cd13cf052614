Imports System.ComponentModel

Namespace MVVM

    ''' <summary>
    ''' Wraps a command so that it is enabled only when the source is enabled and the condition
    ''' holds. The condition is read on each query; a change of the source's state raises
    ''' CanExecuteChanged.
    ''' </summary>
    Friend Class CanExecuteObservableCommandDecorator
        Inherits ObservableCommandDecorator

        Private ReadOnly _CanExecute As Func(Of Boolean)

        Friend Sub New(source As IObservableCommand, canExecute As Func(Of Boolean))
            MyBase.New(source)
            If canExecute Is Nothing Then Throw New ArgumentNullException(NameOf(canExecute))
            _CanExecute = canExecute
        End Sub

        Public Overrides ReadOnly Property IsEnabled As Boolean
            Get
                Return MyBase.IsEnabled AndAlso _CanExecute()
            End Get
        End Property

        Protected Overrides Sub OnSourcePropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            MyBase.OnSourcePropertyChanged(sender, e)
            If e.PropertyName = NameOf(IsExecuting) OrElse e.PropertyName = NameOf(IsEnabled) Then RaiseCanExecuteChanged()
        End Sub

    End Class

End Namespace
