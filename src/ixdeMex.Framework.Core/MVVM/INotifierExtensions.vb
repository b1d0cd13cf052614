' Routes errors and messages into an INotifier's Notification property. Some helpers turn
' exceptions, whether carried in ValueOrException items or thrown by subscriber code, into a
' NotificationMessage. Others copy each non-null Notification of one or more notifiers onto a
' target. The subscribing helpers clear Notification before handling each item, so a stale message
' goes away when the next item arrives.
Imports System.Reactive.Linq
Imports System.Runtime.CompilerServices
Imports System.Reactive

Namespace MVVM

Public Module INotifierExtensions

    ''' <summary>
    ''' Intercepts specified exceptions and sets it's message to the notifier
    ''' </summary>
    <Extension>
    Public Function NotifyOnException(Of TSource)(source As IObservable(Of ValueOrException(Of TSource)), notifier As INotifier) As IObservable(Of ValueOrException(Of TSource))
        If source Is Nothing Then Throw New ArgumentNullException("source")
        If notifier Is Nothing Then Throw New ArgumentNullException("notifier")

        ' Do passes every item through unchanged and only adds the notifier side effect, which
        ' runs once the returned observable is subscribed.
        Return Observable.Do(source, Sub(x)
                                         If x.HasException Then notifier.Notification = New Data.NotificationMessage(x.Exception)
                                     End Sub)
    End Function

    <Extension()>
    Public Function NotifyOnObserverException(Of T)(source As IObservable(Of T), target As INotifier) As IObservable(Of T)
        ' An exception thrown by the downstream observer's OnNext is caught and shown rather than
        ' ending the subscription. Errors from the source itself still go to OnError.
        Return Observable.Create(Of T)(Function(o As IObserver(Of T)) _
                                    source.Subscribe(Sub(v)
                                                         Try
                                                             target.Notification = Nothing
                                                             o.OnNext(v)
                                                         Catch ex As Exception
                                                             target.Notification = New Data.NotificationMessage(ex)
                                                         End Try
                                                     End Sub,
                                                     Sub(ex) o.OnError(ex),
                                                     Sub() o.OnCompleted()))
    End Function

    ''' <summary>
    ''' Subscribes to the specified source and sets the notification in on
    ''' on the target.
    ''' </summary>
    <Extension()>
    Public Function SubscribeWithNotify(Of T)(source As IObservable(Of T), notifier As INotifier, onNext As Action(Of T)) As IDisposable
        Return source.Subscribe(Sub(x)
                                    Try
                                        notifier.Notification = Nothing
                                        ' Any exception from onNext becomes the notification
                                        ' instead of ending the subscription.
                                        onNext.Invoke(x)
                                    Catch ex As Exception
                                        notifier.Notification = New Data.NotificationMessage(ex)
                                    End Try
                                End Sub)
    End Function

    ''' <summary>
    ''' Subscribes to the specified source and sets the notification in on
    ''' on the target.
    ''' </summary>
    <Extension()>
    Public Function SubscribeWithNotify(Of T)(source As IObservable(Of T), notifier As INotifier, onNext As Func(Of T, Task)) As IDisposable
        ' Because this is an Async Sub, the subscription does not wait for the task. A slow
        ' handler can overlap with the next item, and each item clears Notification first.
        Return source.Subscribe(Async Sub(x)
                                    Try
                                        notifier.Notification = Nothing
                                        Await onNext.Invoke(x)
                                    Catch ex As Exception
                                        notifier.Notification = New Data.NotificationMessage(ex)
                                    End Try
                                End Sub)
    End Function

    ''' <summary>
    ''' Null notifications are filtered out, so clearing a source's message does not clear the
    ''' target's.
    ''' </summary>
    Public Function WhenNotificationChanged(target As INotifier) As IObservable(Of Data.NotificationMessage)
        Return target.WhenPropertyValueChanged(Function(x) x.Notification) _
            .Where(Function(x) x IsNot Nothing)
    End Function

    <Extension()>
    Public Function SubscribeNotifications(source As IEnumerable(Of INotifier), target As INotifier) As IDisposable
        ' Merges all sources into one stream, so the latest message from any of them wins on the
        ' target. Disposing the result stops the forwarding.
        Return source.Select(Function(x) WhenNotificationChanged(x)) _
            .Merge() _
            .Subscribe(Sub(x) target.Notification = x)
    End Function

    <Extension()>
    Public Function AttachNotifier(target As INotifier, ParamArray source As INotifier()) As IDisposable
        Return source.Select(Function(x) WhenNotificationChanged(x)).Merge() _
            .Subscribe(Sub(x) target.Notification = x)
    End Function
    <Extension()>
    Public Function UseNotifier(Of T As {ICompositeDisposable, INotifier})(source As T, target As INotifier) As T
        ' Tying the forwarding subscription to source.Disposables ends it when the source is
        ' disposed. The source is returned for chaining.
        WhenNotificationChanged(source).Subscribe(Sub(x) target.Notification = x) _
            .DisposeWith(source.Disposables)

        Return source
    End Function

End Module
End Namespace
