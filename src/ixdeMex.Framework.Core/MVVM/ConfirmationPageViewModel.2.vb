' Shows a title and message taken from a ConfirmationContext when the page is navigated to, and
' keeps the context's optional task to run when the user confirms. Confirming marks the page busy
' while the task runs, then closes the page unless a notification is showing.
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
Public Class ConfirmationPageViewModel
    Inherits PageViewModel
    Implements INavigateTo(Of ConfirmationContext)

    Protected Property TaskFactory As Func(Of Task)

    Public ReadOnly Property ConfirmCommand As IObservableCommand

    Private _Message As String
    Public Property Message As String
        Get
            Return _Message
        End Get
        Set(value As String)
            Me.SetValue(_Message, value, Nothing, NameOf(Message), False)
        End Set
    End Property

    ''' <summary>
    ''' If the task throws, the Finally block clears busy and the exception leaves before any close
    ''' is requested. A task that sets a Notification keeps the page open so its message stays
    ''' visible.
    ''' </summary>
    Private Async Function ExecuteConfirmAsync() As Task
        If Me.TaskFactory Is Nothing Then
            Me.RequestClose()
            Exit Function
        End If

        Me.Progress.IsBusy = True

        Try
            Await Me.TaskFactory.Invoke()
        Finally
            Me.Progress.IsBusy = False
        End Try

        If Me.Notification Is Nothing Then Me.RequestClose()

    End Function

    Public Function OnNavigate(context As ConfirmationContext) As Task Implements INavigateTo(Of ConfirmationContext).OnNavigate
        Me.Title = context.Title
        Me.Message = context.Message
        Me.TaskFactory = context.TaskFactory
        ' Removing index 0 assumes Commands already holds an entry in the first position when no
        ' task is given.
        If Me.TaskFactory Is Nothing Then Me.Commands.RemoveAt(0)
        Return Task.CompletedTask
    End Function
End Class
End Namespace
