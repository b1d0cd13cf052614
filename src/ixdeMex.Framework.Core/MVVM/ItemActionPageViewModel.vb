' Runs one named action over a list of items, reports progress item by item, and keeps the page
' open when any item fails. Navigation fills in the title, the save button's caption, the message
' and the style. It also wraps each context item in an ItemViewModel together with its display
' name and task factory. The inherited save command then calls Save, which works through those
' items in order.
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM

    Public Class ItemActionPageViewModel : Inherits SavePageViewModel
        Implements INavigateTo(Of ItemActionContext)

        Private _Message As String
        Private _Style As ItemActionStyle

        Protected Overrides ReadOnly Property WhenCanClose As IObservable(Of Boolean)
            Get
                ' Closing is always allowed here, in place of the base class's rule.
                Return Observable.Return(True)
            End Get
        End Property

        Public Property Message As String
            Get
                Return _Message
            End Get
            Set(value As String)
                SetValue(_Message, value, Nothing, NameOf(Message), False)
            End Set
        End Property

        Public ReadOnly Property Items As New ObservableCollectionExtended(Of ItemViewModel)

        Public Property Style As ItemActionStyle
            Get
                Return _Style
            End Get
            Private Set(value As ItemActionStyle)
                SetValue(_Style, value, Nothing, NameOf(Style), False)
            End Set
        End Property

        Friend Function View(context As ItemActionContext) As Task Implements INavigateTo(Of ItemActionContext).OnNavigate
            Title = context.Title
            SaveCommandDescription.Title = context.ActionName
            Message = context.Message
            Style = context.Style
            context.Items.Select(
                Function(x)
                    Return New ItemViewModel(x, context.ItemNameGetter(x), context.ItemTaskFactory)
                End Function).PopulateInto(Items)

            Return Task.CompletedTask
        End Function

        Protected Overrides Async Function Save() As Task
            ' The token source is tied to the page's close-time disposables, so closing the page
            ' cancels the items that remain.
            Dim cts = New CancellationDisposable().DisposeWith(OnCloseDisposables)

            For i = 0 To Items.Count - 1
                If cts.Token.IsCancellationRequested Then Exit For

                ' The progress reported before each item is the share already finished. For
                ' example, with four items it reports 0, 0.25, 0.5 and 0.75, then 1 after the
                ' loop.
                Dim progressValue = i / Items.Count

                Progress.Report(progressValue)

                Await Items(i).PerformTaskAsync(cts.Token)
            Next

            Progress.Report(1)

            ' On any failure the page stays open and saving is disabled, which leaves the per-item
            ' errors visible.
            If Items.Any(Function(x) x.HasError) Then
                CloseOnSave = False
                CanSave = False
            End If
        End Function
    End Class
End Namespace
