' Presents a delete confirmation page for one or more named items and deletes them through a
' caller-supplied callback. OnNavigate or View must run before DeleteCommand so that the item
' list, the callback and the display names are set. Changes to any naming or format property
' re-raise Message, which is built from EffectiveItemName. ExecuteDeleteAsync deletes the items
' one after another and gathers every failure into Errors. It then shows either a notification or
' closes the page.
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.Extensions
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
    Public Class DeletePageViewModel
        Inherits PageViewModel
        Implements INavigateTo(Of DeleteContext)

        ''' <summary>
        ''' The command is enabled only when both flags passed to the lambda are true, and
        ''' WithSingleExecution keeps a second delete from starting while one is running.
        ''' </summary>
        Public ReadOnly Property DeleteCommand As IObservableCommand = ExecuteCommand(AddressOf ExecuteDeleteAsync).
                                                                                     WithSingleExecution().
                                                                                     WithCanExecute(Function(notBusy, noNotification) notBusy AndAlso noNotification)


        Public Property ItemTypeName As String
            Get
                Return _ItemTypeName
            End Get
            Set(value As String)
                If SetValue(_ItemTypeName, value) Then
                    RaisePropertyChanged(Function() [Message])
                End If
            End Set
        End Property
        Private _ItemTypeName As String

        Public Property ItemTypePluralName As String
            Get
                Return _ItemTypePluralName
            End Get
            Set(value As String)
                If SetValue(_ItemTypePluralName, value) Then
                    RaisePropertyChanged(Function() [Message])
                End If
            End Set
        End Property
        Private _ItemTypePluralName As String

        Public Property MessageFormat As String
            Get
                Return _MessageFormat
            End Get
            Set(value As String)
                If SetValue(_MessageFormat, value) Then
                    RaisePropertyChanged(Function() [Message])
                End If
            End Set
        End Property
        Private _MessageFormat As String

        ''' <summary>
        ''' Picks the singular name for exactly one item, then the plural name, then the singular
        ''' name with "s" added. For example, three items with only "File" set give "Files".
        ''' </summary>
        Public ReadOnly Property EffectiveItemName As String
            Get
                If HasSingleItem Then Return ItemTypeName
                If String.IsNullOrEmpty(ItemTypePluralName) Then Return ItemTypeName & "s"
                Return ItemTypePluralName
            End Get
        End Property

        Public ReadOnly Property [Message] As String
            Get
                ' An empty or null format yields Nothing rather than text. Otherwise {0} is
                ' replaced by the effective name, so "Delete {0}?" with two items and the default
                ' name gives "Delete Items?".
                If String.IsNullOrEmpty(MessageFormat) Then Return Nothing
                Return String.Format(MessageFormat, EffectiveItemName)
            End Get
        End Property

        Public Property Items As IEnumerable(Of String)
            Get
                Return _Items
            End Get
            Set(value As IEnumerable(Of String))
                ' HasSingleItem and Message are raised because both are derived from Items.
                If SetValue(_Items, value) Then
                    RaisePropertyChanged(Function() HasSingleItem)
                    RaisePropertyChanged(Function() [Message])
                End If
            End Set
        End Property
        Private _Items As IEnumerable(Of String)

        Public ReadOnly Property HasSingleItem As Boolean
            Get
                ' A null list counts as not single. Count() walks the whole sequence on every
                ' read.
                Return Items IsNot Nothing AndAlso Items.Count() = 1
            End Get
        End Property

        Public ReadOnly Property Errors As IEnumerable(Of String)
            Get
                Return _Errors
            End Get
        End Property
        Private ReadOnly _Errors As New List(Of String)

        Public Property ErrorMessageFormat As String
            Get
                Return _ErrorMessageFormat
            End Get
            Set(value As String)
                _ErrorMessageFormat = value
            End Set
        End Property
        Private _ErrorMessageFormat As String

        Public Property MultiErrorMessageFormat As String
            Get
                Return _MultiErrorMessageFormat
            End Get
            Set(value As String)
                _MultiErrorMessageFormat = value
            End Set
        End Property
        Private _MultiErrorMessageFormat As String

        Private Async Function ExecuteDeleteAsync() As Task
            ' Clearing first makes sure a rerun reports only its own failures.
            _Errors.Clear()
            Progress.Update(My.Resources.Actions.Deleting)
            ' The items are awaited one at a time, in list order. A failure is caught per item, so
            ' the rest are still attempted.
            For Each itm In _ToDelete
                Try
                    Await _TaskFactory.Invoke(itm)
                Catch ex As Exception
                    Dim msg = String.Format(ErrorMessageFormat, itm.Name, ex.Message)
                    _Errors.Add(msg)
                End Try
            Next
            Progress.Reset()

            ' One failure is shown as its own formatted message, and two or more are summarised by
            ' count. For example, three items with two failures format MultiErrorMessageFormat
            ' with 2. The page closes only when nothing failed.
            If Errors.Count = 1 Then
                DisplayNotificationMessage(Errors.First, NotificationMessageType.Error)
            ElseIf Errors.Count >= 2 Then
                DisplayNotificationMessage(String.Format(MultiErrorMessageFormat, Errors.Count), NotificationMessageType.Error)
            Else
                RequestClose()
            End If
        End Function

        Private _ToDelete As List(Of IName)
        Private _TaskFactory As Func(Of IName, Task)
        Public Function OnNavigate(context As DeleteContext) As Task Implements INavigateTo(Of DeleteContext).OnNavigate
            View(context.Items, context.TaskFactory, context.ItemTypeName)
            Return Task.CompletedTask
        End Function

        Public Sub View(ByVal items As IEnumerable(Of IName),
                        ByVal taskFactory As Func(Of IName, Task),
                        Optional ByVal itemTypeName As String = "Item")
            ' Rejects a null or empty sequence up front so the delete loop always has something to
            ' act on.
            If items Is Nothing OrElse items.Count = 0 Then Throw New ArgumentException("cannot be null or empty", NameOf(items))
            If taskFactory Is Nothing Then Throw New ArgumentNullException(NameOf(taskFactory))
            ' Copies the sequence to a list, so later changes to the caller's sequence do not
            ' alter what gets deleted.
            _ToDelete = items.ToList()
            _TaskFactory = taskFactory
            Me.ItemTypeName = itemTypeName
            ' Items must be assigned before the title line below, because EffectiveItemName reads
            ' HasSingleItem from Items. The title gets the effective name appended to whatever it
            ' already holds.
            Me.Items = items.Select(Function(x) x.Name).ToList
            Me.Title = Me.Title & " " & EffectiveItemName
        End Sub

        Public Shared Function Redirect(Of T As IName)(
                                         items As IEnumerable(Of T),
                                         taskFactory As Func(Of T, Task),
                                         Optional itemTypeName As String = "Item",
                                         Optional navContext As NavigationContext = Nothing) As Redirect
            ' Adapts the typed callback to the IName-typed one that the page stores. The
            ' DirectCast succeeds for the items passed in here, which are of type T.
            Dim context As New DeleteContext(items, Function(item As IName) taskFactory.Invoke(DirectCast(item, T)), itemTypeName)
            Return New Redirect(GetType(DeletePageViewModel), context, navContext)
        End Function
    End Class
End Namespace
