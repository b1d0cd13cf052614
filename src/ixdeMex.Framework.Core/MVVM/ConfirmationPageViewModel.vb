' Shows a yes/no confirmation page. Navigation copies a title and a message from the context onto
' the page, and the caller awaits a Boolean result. The OK command records the confirmation and
' asks the page to close, while Cancel uses the inherited close command. The result is read from a
' flag when the page reports that it has closed.
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Reactive.Threading.Tasks
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData
Imports ixdeMex.Framework.Core.My.Resources

Namespace MVVM

    Public Class ConfirmationPageViewModel : Inherits PageViewModel
        Implements INavigateTo(Of ConfirmationContext), INavigateTo(Of ConfirmationContext, Boolean)

        Private _Message As String
        ''' <summary>
        ''' Stays False unless OK ran, so closing by Cancel or any other route yields False.
        ''' </summary>
        Private _Confirmed As Boolean

        Public Sub New()
            MyBase.New(Nothing)

            _ConfirmCommand =
                PageViewModelExtensions.CreateCommand(Me, AddressOf Confirm, Nothing).DisposeWith(Me)

            Commands.ReplaceAll(
                {New CommandViewModel(CloseCommand, Labels.Cancel, False, True, Nothing),
                 New CommandViewModel(ConfirmCommand, Labels.OK, True, False, Nothing)})
        End Sub

        Public ReadOnly Property ConfirmCommand As IObservableCommand

        Public Property Message As String
            Get
                Return _Message
            End Get
            Set(value As String)
                SetValue(_Message, value, Nothing, NameOf(Message), False)
            End Set
        End Property

        Friend Function View(context As ConfirmationContext) As Task _
            Implements INavigateTo(Of ConfirmationContext).OnNavigate, INavigateTo(Of ConfirmationContext, Boolean).OnNavigate

            Title = context.Title
            Message = context.Message

            Return Task.CompletedTask
        End Function

        Private Sub Confirm()
            ' Set before the close is requested, so GetResultAsync reads True when the close is
            ' reported.
            _Confirmed = True
            RequestClose()
        End Sub

        Public Function GetResultAsync() As Task(Of Boolean) Implements INavigateTo(Of ConfirmationContext, Boolean).GetResultAsync
            ' Take(1) ends the sequence after the first close so that ToTask can complete with
            ' that value.
            Return WhenClosed _
                .Select(Function(__) _Confirmed) _
                .Take(1) _
                .ToTask()
        End Function
    End Class
End Namespace
