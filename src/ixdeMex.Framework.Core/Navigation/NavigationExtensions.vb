' Rx helpers that connect pages to navigation. UseNavigation forwards a source's navigation
' requests to a manager, and the subscription lasts as long as the source's Disposables.
' NavigateAndActivate takes a stream of pages in pairs: it deactivates the previous page,
' activates the current one and emits a NavigationInfo. The single-target helpers set IPage flags
' around OnNavigate or OnNavigatedFrom and report failures as error notifications.
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Data

Namespace Navigation

    Public Module NavigationExtensions


        <System.Runtime.CompilerServices.Extension>
        Public Function UseNavigation(Of T As {INavigate, ICompositeDisposable}) _
                    (source As T,
                     navigator As INavigationManager) As T

            ' The subscription goes into source.Disposables, so disposing the source stops
            ' forwarding. Returning source allows chaining.
            source.WhenNavigateRequested _
            .Subscribe(Sub(x) navigator.Navigation.Navigate(x)) _
            .DisposeWith(source.Disposables)

            Return source

        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function UseNavigation(Of T As {INavigate, ICompositeDisposable}) _
                    (source As T,
                     selector As Func(Of INavigationManager)) As T

            ' The selector is called for each request, so the target manager can change over time.
            ' When it returns Nothing, the request is dropped.
            source.WhenNavigateRequested _
            .Subscribe(Sub(x) selector.Invoke()?.Navigation.Navigate(x)) _
            .DisposeWith(source.Disposables)

            Return source

        End Function


        <System.Runtime.CompilerServices.Extension>
        Public Function WhenNavigateRequested(Of T As INavigate)(source As IObservable(Of T)) As IObservable(Of NavigationRequest)

            ' Switch listens only to the latest item's requests. A Nothing item maps to Empty,
            ' which silences requests until a non-null item arrives.
            Return source.Select(Function(x) If(x Is Nothing, Observable.Empty(Of NavigationRequest), x.WhenNavigateRequested)).Switch

        End Function

#Region " NavigationTo"

        <System.Runtime.CompilerServices.Extension>
        Public Function NavigateAndActivate(Of T As {INavigateTo, IPage}) _
                    (target As IObservable(Of T),
                     Optional notifier As INotifier = Nothing) _
                    As IObservable(Of NavigationInfo(Of T))

            ' Buffer(2, 1) makes sliding pairs, and Where drops the single-item buffer left at
            ' completion. For example, A, B, C gives (A,B) and (B,C), so the first value alone is
            ' never activated.
            Return target.Buffer(2, 1).Where(Function(x) x.Count = 2).Select( _
                Function(x) New With {.Previous = x(0), .Current = x(1)}) _
                    .SelectMany(Async Function(x)
                                    Dim successfullynavigated As Boolean = True
                                    ' The result of deactivation is ignored, so
                                    ' SuccessfullyNavigated describes only Current. It stays True
                                    ' when Current is Nothing.
                                    If x.Previous IsNot Nothing Then NavigateFromAndDeactivate(x.Previous, notifier)
                                    If x.Current IsNot Nothing Then successfullynavigated = Await NavigateToAndActivateAsync(x.Current, notifier)
                                    Return New NavigationInfo(Of T)(x.Previous, x.Current, successfullynavigated)
                                End Function)
        End Function


        <System.Runtime.CompilerServices.Extension>
        Public Function NavigateFromAndDeactivate(target As IPage,
                                                  Optional notifier As INotifier = Nothing) As Boolean
            ' When no notifier is passed, the page itself receives the error message.
            If notifier Is Nothing Then notifier = target
            Try
                ' IsActive is cleared before OnNavigatedFrom, so it stays False even when that
                ' call throws.
                target.IsActive = False
                target.OnNavigatedFrom()
                Return True
            Catch ex As Exception
                notifier.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error)
                Return False
            End Try

        End Function


        <System.Runtime.CompilerServices.Extension>
        Public Async Function NavigateToAndActivateAsync(Of T As {INavigateTo, IPage})(target As T,
                                                      Optional notifier As INotifier = Nothing) As Task(Of Boolean)

            If notifier Is Nothing Then notifier = target

            Try
                ' IsLoading and IsActive are set before OnNavigate. After ConfigureAwait(False),
                ' the later flag updates may run off the caller's context.
                target.IsLoading = True
                target.IsActive = True

                Await target.OnNavigate().ConfigureAwait(False)
                target.IsLoaded = True

                Return True
            Catch ex As Exception
                notifier.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error)
                Return False
            Finally
                ' IsLoading is cleared whether OnNavigate succeeded or failed.
                target.IsLoading = False
            End Try


        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Async Function NavigateToAndActivateAsync(Of TParam)(target As INavigateTo(Of TParam),
                                                      param As TParam,
                                                      Optional notifier As INotifier = Nothing) As Task(Of Boolean)

            ' For this overload the target need not be an IPage or an INotifier. Flag updates are
            ' skipped when it is not an IPage.
            If notifier Is Nothing AndAlso TypeOf target Is INotifier Then notifier = CType(target, INotifier)
            Dim c As IPage = TryCast(target, IPage)

            Try
                If c IsNot Nothing Then c.IsLoading = True
                If c IsNot Nothing Then c.IsActive = True

                Await target.OnNavigate(param).ConfigureAwait(False)
                If c IsNot Nothing Then c.IsLoaded = True

                Return True
            Catch ex As Exception
                ' With a notifier, execution falls through to Return False. Without one, the
                ' exception propagates.
                If notifier IsNot Nothing Then notifier.Notification = New NotificationMessage(ex.Message, NotificationMessageType.Error) Else Throw ex
            Finally
                If c IsNot Nothing Then c.IsLoading = False
            End Try


            Return False
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function NavigateFrom(Of T As INavigateFrom) _
                    (target As IObservable(Of T)) As IObservable(Of T)

            ' OnNavigatedFrom runs for each value only while the stream is subscribed. Values pass
            ' on unchanged.
            Return target.Do(Sub(x)
                                 x.OnNavigatedFrom()
                             End Sub)

        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function NavigateFromAndDispose(Of T As INavigateFrom) _
                    (target As IObservable(Of T)) As IObservable(Of T)

            Return target.Do(Sub(x)
                                 x.OnNavigatedFrom()
                                 ' Dispose runs after OnNavigatedFrom, and only for values that
                                 ' implement IDisposable.
                                 TryCast(x, IDisposable)?.Dispose()
                             End Sub)

        End Function

#End Region

    End Module
End Namespace
