' Extension methods that build observable commands for an INotifier and tie each command's run
' state to that notifier's Notification. Each CreateCommand overload delegates to the matching
' ObservableCommand.Create and then passes the result through AttachNotifierToCommand. So every
' command made here clears the notification when it starts executing and shows any error it
' reports.
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Runtime.CompilerServices
Imports ixdeMex.Framework.Core.Data

Namespace MVVM

    Public Module PageViewModelExtensions

#Region "NotificationObject"

        ''' <summary>
        ''' The generic overloads return IObservableCommand(Of TParameter) so the caller keeps the
        ''' typed parameter; a scheduler left as Nothing is passed straight on to
        ''' ObservableCommand.Create.
        ''' </summary>
        <Extension()>
        Public Function CreateCommand(Of TParameter)(ByVal notifier As INotifier,
                                                     ByVal execute As Action(Of TParameter),
                                                     Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
                                                     Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)
            Dim cmd As IObservableCommand(Of TParameter) = ObservableCommand.Create(Of TParameter)(execute, canExecuteSource, scheduler)
            AttachNotifierToCommand(notifier, cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' Cancellable asynchronous overload: the execute delegate takes a CancellationToken and
        ''' returns the Task to run.
        ''' </summary>
        <Extension()>
        Public Function CreateCommand(ByVal notifier As INotifier,
                                      ByVal execute As Func(Of Threading.CancellationToken, Threading.Tasks.Task),
                                      Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
                                      Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand
            Dim cmd As IObservableCommand = ObservableCommand.Create(execute, canExecuteSource, scheduler)
            AttachNotifierToCommand(notifier, cmd)
            Return cmd
        End Function

        <Extension()>
        Public Function CreateCommand(Of TParameter)(ByVal notifier As INotifier,
                                                     ByVal execute As Func(Of TParameter, System.Threading.Tasks.Task),
                                                     Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing,
                                                     Optional ByVal scheduler As IScheduler = Nothing) As IObservableCommand(Of TParameter)
            Dim cmd As IObservableCommand(Of TParameter) = ObservableCommand.Create(Of TParameter)(execute, canExecuteSource, scheduler)
            AttachNotifierToCommand(notifier, cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' The Action and Func(Of Task) overloads take no scheduler and always pass Nothing to
        ''' ObservableCommand.Create.
        ''' </summary>
        <Extension()>
        Public Function CreateCommand(ByVal notifier As INotifier,
                                      ByVal execute As Action,
                                      Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing) As IObservableCommand
            Dim cmd As IObservableCommand = ObservableCommand.Create(execute, canExecuteSource, Nothing)
            AttachNotifierToCommand(notifier, cmd)
            Return cmd
        End Function

        <Extension()>
        Public Function CreateCommand(ByVal notifier As INotifier,
                                      ByVal execute As Func(Of Threading.Tasks.Task),
                                      Optional ByVal canExecuteSource As IObservable(Of Boolean) = Nothing) As IObservableCommand
            Dim cmd As IObservableCommand = ObservableCommand.Create(execute, canExecuteSource, Nothing)
            AttachNotifierToCommand(notifier, cmd)
            Return cmd
        End Function

        ''' <summary>
        ''' Two subscriptions link command and notifier. Each time the command's status stream
        ''' yields Executing, the notification is set to Nothing, so a message from an earlier
        ''' failure disappears when the command runs again. Each exception on the Errors stream is
        ''' wrapped in a NotificationMessage and shown.
        ''' </summary>
        Private Sub AttachNotifierToCommand(ByVal notifier As INotifier, ByVal command As IObservableCommand)
            command.Where(Function(x) x = CommandStatus.Executing) _
                   .Subscribe(Sub(x) notifier.Notification = Nothing)
            command.Errors.Subscribe(Sub(ex) notifier.Notification = New NotificationMessage(ex))
        End Sub

#End Region

    End Module

End Namespace
