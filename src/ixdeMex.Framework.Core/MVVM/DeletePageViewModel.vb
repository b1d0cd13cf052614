' Runs a delete confirmation page. Navigation supplies a context with the items' display names and
' either a per-item delete or a delete-all task factory. The title and message are built from the
' item type name and the number of items. The delete command collects every failure rather than
' stopping at the first, then reports the failures in one notification and stays open, or closes
' when nothing failed. Callers awaiting the result get True once a delete was attempted, even if
' some items failed.
Imports System.Reactive.Linq
Imports System.Reactive.Threading.Tasks
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Navigation
Imports DynamicData.Binding

Namespace MVVM

    Public Class DeletePageViewModel : Inherits PageViewModel
        Implements INavigateTo(Of DeleteContext), INavigateTo(Of DeleteContext, Boolean)

        Private _ItemTypeName As String
        Private _ItemTypePluralName As String
        Private _MessageFormat As String
        Private _Items As IEnumerable(Of String)
        Private _Context As DeleteContext
        ''' <summary>
        ''' Set after a delete run whether or not errors occurred; this is the value reported when
        ''' the page closes.
        ''' </summary>
        Private _HasAttemptedDelete As Boolean

        Public ReadOnly Property DeleteCommand As IObservableCommand = ExecuteCommand(AddressOf ExecuteDeleteAsync, WhenNotBusy)

        Public ReadOnly Property DeleteCommandDescription As CommandViewModel = New CommandViewModel(DeleteCommand, My.Resources.Labels.Delete, True)

        Public Property ItemTypeName As String
            Get
                Return _ItemTypeName
            End Get
            Set(value As String)
                ' Message is computed from this name through EffectiveItemName, so a change here
                ' also notifies bindings of Message.
                If SetValue(_ItemTypeName, value, Nothing, NameOf(ItemTypeName), False) Then _
                    RaisePropertyChanged(Function() Message)
            End Set
        End Property

        Public Property ItemTypePluralName As String
            Get
                Return _ItemTypePluralName
            End Get
            Set(value As String)
                If SetValue(_ItemTypePluralName, value, Nothing, NameOf(ItemTypePluralName), False) Then _
                    RaisePropertyChanged(Function() Message)
            End Set
        End Property

        Public Property MessageFormat As String
            Get
                Return _MessageFormat
            End Get
            Set(value As String)
                If SetValue(_MessageFormat, value, Nothing, NameOf(MessageFormat), False) Then _
                    RaisePropertyChanged(Function() Message)
            End Set
        End Property

        Public ReadOnly Property EffectiveItemName As String
            Get
                ' For example, with one name in Items, or with no plural name set, the singular
                ' name is used. With three names and a plural name set, the plural is used. Items
                ' of Nothing counts as not single.
                If HasSingleItem OrElse String.IsNullOrEmpty(ItemTypePluralName) Then Return ItemTypeName

                Return ItemTypePluralName
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                If String.IsNullOrEmpty(MessageFormat) Then Return Nothing

                Return String.Format(MessageFormat, EffectiveItemName)
            End Get
        End Property

        Public Property Items As IEnumerable(Of String)
            Get
                Return _Items
            End Get
            Set(value As IEnumerable(Of String))
                If SetValue(_Items, value, Nothing, NameOf(Items), False) Then
                    RaisePropertyChanged(Function() HasSingleItem)
                    RaisePropertyChanged(Function() Message)
                End If
            End Set
        End Property

        Public ReadOnly Property HasSingleItem As Boolean
            Get
                ' Nothing, or any count other than one, gives False.
                Return Items IsNot Nothing AndAlso Items.Count = 1
            End Get
        End Property

        Public ReadOnly Property Errors As New ObservableCollectionExtended(Of String)

        Public Property ErrorMessageFormat As String

        Public Property MultiErrorMessageFormat As String

        Private Async Function ExecuteDeleteAsync() As Task
            ' Cleared first so that errors from an earlier attempt are not counted with this one.
            Errors.Clear()

            If _Context.IsDeleteAll Then
                Await DeleteAllAsync()
            Else
                Await DeleteItemsAsync()
            End If

            Progress.Reset()
            _HasAttemptedDelete = True

            ' A single error is shown as it is. Two or more errors become one message that carries
            ' the count; for example, three failures format MultiErrorMessageFormat with 3. The
            ' page stays open in both cases, and only a run without errors closes it.
            If Errors.Count = 1 Then
                DisplayNotificationMessage(Errors.First(), NotificationMessageType.Error)
            ElseIf Errors.Count >= 2 Then
                DisplayNotificationMessage(
                    String.Format(MultiErrorMessageFormat, Errors.Count),
                    NotificationMessageType.Error)
            Else
                RequestClose()
            End If
        End Function

        Private Async Function DeleteAllAsync() As Task
            Try
                Await _Context.DeleteAllItemsTaskFactory.Invoke()
            Catch ex As Exception
                ' The failure is recorded rather than rethrown, so ExecuteDeleteAsync can report
                ' it and keep the page open.
                Errors.Add(ex.Message)
            End Try

        End Function

        Private Async Function DeleteItemsAsync() As Task
            ' Items and DisplayNames are read at the same index, so the name for item i is
            ' expected at position i of DisplayNames.
            For i As Integer = 0 To _Context.Items.Count - 1
                Dim item = _Context.Items(i)

                Try
                    ' Each item is awaited in turn, and a failure does not stop the loop, so later
                    ' items are still attempted.
                    Await _Context.DeleteItemTaskFactory(item)
                Catch ex As Exception
                    Dim itemName = _Context.DisplayNames(i)

                    Errors.Add(String.Format(ErrorMessageFormat, itemName, ex.Message))
                End Try
            Next
        End Function

        Friend Function View(context As DeleteContext) As Task Implements INavigateTo(Of DeleteContext).OnNavigate, _
            INavigateTo(Of DeleteContext, Boolean).OnNavigate

            _Context = context
            ItemTypeName = context.ItemTypeName

            Items = context.DisplayNames

            ' Runs after Items is set, so EffectiveItemName sees the final count.
            Title &= " " & EffectiveItemName

            Return Task.CompletedTask
        End Function

        Public Function GetResultAsync() As Task(Of Boolean) Implements INavigateTo(Of DeleteContext, Boolean).GetResultAsync
            ' Completes with _HasAttemptedDelete at the first close, so closing without running
            ' the delete gives False.
            Return WhenClosed.
                Select(Function(__) _HasAttemptedDelete).
                Take(1).
                ToTask()
        End Function
    End Class
End Namespace
