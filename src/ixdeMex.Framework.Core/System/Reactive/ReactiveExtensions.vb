Imports ixdeMex.Framework.Core
Imports System.Threading
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Reactive
Imports ixdeMex.Framework.Core.Data

Namespace Global.System.Reactive
Public Module ReactiveExtensions

    ''' <summary>
    ''' Sets the target to the specified compositeDisposable and returns target
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="target"></param>
    ''' <param name="compositeDisposable"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function DisposeWith(Of T As System.IDisposable)(ByVal target As T, ByVal compositeDisposable As CompositeDisposable) As T
        ' Returns the target so the call can sit at the end of a fluent chain. If the composite is
        ' already disposed, Add disposes the target at once.
        compositeDisposable.Add(target)
        Return target
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function DisposeItemsWith(Of T As {IEnumerable(Of IDisposable)})(ByVal target As T, ByVal compositeDisposable As CompositeDisposable) As T
        ' The items are enumerated when the composite is disposed, not now, so the collection's
        ' contents at disposal time decide what gets disposed.
        Dim d = Disposable.Create(Sub() target.ForEach(Sub(x) x.Dispose()))
        compositeDisposable.Add(d)
        Return target
    End Function

    ''' <summary>
    ''' Returns an System.IObservable(Of System.Reactive.Unit)   
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function ToUnit(Of T)(ByVal target As System.IObservable(Of T)) As System.IObservable(Of System.Reactive.Unit)
        Return target.Select(Function(__) Unit.Default)
    End Function

    ''' <summary>
    ''' Shorthand for .StartWith(Unit.Default)
    ''' </summary>
    ''' <param name="target"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function StartWithUnit(ByVal target As System.IObservable(Of System.Reactive.Unit)) As System.IObservable(Of System.Reactive.Unit)
        ' The Unit is emitted at subscription, before any source item.
        Return target.StartWith(Unit.Default)
    End Function


    ''' <summary>
    ''' Projects each element of an observable sequence to and System.Collections.Generic.IEnumerable(Of TResult) and combines the resulting sequences into one indexed sequence
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <typeparam name="TResult"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectManyIndexed(Of TSource, TResult)(ByVal source As System.IObservable(Of TSource), ByVal selector As Func(Of TSource, IEnumerable(Of TResult))) As System.IObservable(Of IndexedItem(Of TResult))
        Return source.SelectMany(Function(x) selector(x).AsIndexed)
    End Function


    ''' <summary>
    ''' Projects each element of an observable sequence to an System.Threading.Tasks.Task and combines the resulting tasks into an observable sequence of System.Reactive.Unit
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectMany(Of TSource)(ByVal source As System.IObservable(Of TSource), ByVal selector As Func(Of TSource, Task)) As System.IObservable(Of Unit)
        ' Tasks for successive items may overlap, and each completion emits one Unit, in
        ' completion order.
        Return source.SelectMany(Async Function(x)
                                     Await selector.Invoke(x)
                                     Return Unit.Default
                                 End Function)
    End Function

    ''' <summary>
    ''' Projects each element of an observable sequence to an System.Threading.Tasks.Task and combines the resulting tasks into an observable sequence of System.Reactive.Unit ,
    ''' wrapping exceptions in ValueOrException
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectManyWrapException(Of TSource)(ByVal source As System.IObservable(Of TSource), ByVal selector As Func(Of TSource, Task)) As System.IObservable(Of ValueOrException(Of Unit))
        ' Exceptions become values, so one failed task does not end the stream. Tasks run
        ' concurrently, and results arrive in completion order, not source order.
        Return source.SelectMany(Async Function(x)
                                     Try
                                         Await selector.Invoke(x)
                                         Return New ValueOrException(Of Unit)(Unit.Default)
                                     Catch e As Exception
                                         Return New ValueOrException(Of Unit)(e)
                                     End Try
                                 End Function)
    End Function

    ''' <summary>
    ''' Projects each element of an observable sequence to an System.Threading.Tasks.Task and combines the resulting tasks into an observable sequence of System.Reactive.Unit ,
    ''' wrapping exceptions in ValueOrException
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectManyWrapException(Of TSource, TResult)(ByVal source As System.IObservable(Of TSource), ByVal selector As Func(Of TSource, Task(Of TResult))) As System.IObservable(Of ValueOrException(Of TResult))
        Return source.SelectMany(Async Function(x)
                                     Try
                                         Dim __ = Await selector.Invoke(x)
                                         Return New ValueOrException(Of TResult)(__)
                                     Catch e As Exception
                                         ' This overload also writes each caught exception to the
                                         ' console before wrapping it.
                                         Console.WriteLine(e)
                                         Return New ValueOrException(Of TResult)(e)
                                     End Try
                                 End Function)
    End Function

    ''' <summary>
    ''' Acts on the given ValueOrException if the exception is set
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="method"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function OnException(Of TSource)(ByVal source As IObservable(Of ValueOrException(Of TSource)), ByVal method As Action(Of Exception, TSource)) As IObservable(Of ValueOrException(Of TSource))
        ' The check runs when the operator is built, not when it is subscribed.
        If method Is Nothing Then Throw New ArgumentNullException("method")
        Return source.Do(Sub(x) If x.HasException Then method.Invoke(x.Exception, x.Value))
    End Function

    ''' <summary>
    ''' Acts on the given ValueOrException if the exception is set
    ''' </summary>
    ''' <param name="source"></param>
    ''' <param name="method"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function OnException(Of TSource)(ByVal source As IObservable(Of ValueOrException(Of TSource)), ByVal method As Action(Of Exception)) As IObservable(Of ValueOrException(Of TSource))
        If method Is Nothing Then Throw New ArgumentNullException("method")
        Return source.Do(Sub(x) If x.HasException Then method.Invoke(x.Exception))
    End Function

    ''' <summary>
    ''' Returns the Value of the ValueOrException if it has no exception    
    ''' </summary>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function WhereNoExceptionSelectValue(Of TSource)(ByVal source As IObservable(Of ValueOrException(Of TSource))) As IObservable(Of TSource)
        ' Items that carry an exception are dropped here without any notice.
        Return source.Where(Function(x) Not x.HasException).Select(Function(x) x.Value)
    End Function

    ''' <summary>
    ''' Projects each element of an observable sequence to an System.Threading.Tasks.Task and combines the resulting tasks into an observable sequence of System.Reactive.Unit
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectMany(Of TSource)(ByVal source As System.IObservable(Of TSource), ByVal selector As Func(Of TSource, CancellationToken, Task)) As System.IObservable(Of Unit)
        ' This uses the Rx overload that supplies a token, which is cancelled when the
        ' subscription is disposed.
        Return source.SelectMany(Async Function(x, ct)
                                     Await selector(x, ct)
                                     Return Unit.Default
                                 End Function)
    End Function

    ''' <summary>
    ''' Takes an observablesequence and returns an observable sequence containing the previous element
    ''' </summary>
    ''' <typeparam name="TSource">Previous type</typeparam>
    ''' <param name="source">Observable source</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SelectPrevious(Of TSource)(ByVal source As IObservable(Of TSource)) As IObservable(Of TSource)
        ' Buffer(2, 1) pairs each element with its successor, so x.Item(0) is the previous element.
        Return source.Buffer(2, 1).Where(Function(x) x.Count = 2).Select(Function(x) x.Item(0))
    End Function


    ''' <summary>
    ''' Takes an observablesequence and returns an observable sequence containing the previous element
    ''' </summary>
    ''' <typeparam name="TSource">Previous type</typeparam>
    ''' <param name="source">Observable source</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function PairWithPrevious(Of TSource)(ByVal source As IObservable(Of TSource)) As IObservable(Of PreviousCurrentPair(Of TSource))
        ' Buffer(2, 1) over a, b, c gives [a, b], [b, c] and, on completion, [c]. The Count = 2
        ' filter drops the trailing single-item buffer, so the first pair appears only with the
        ' second element.
        Return source.Buffer(2, 1).Where(Function(x) x.Count = 2).Select(Function(x) New PreviousCurrentPair(Of TSource)(x(0), x(1)))
    End Function

    ''' <summary>
    ''' Takes an observable sequence containing PreviousCurrentPairs and warms "Previous" so that it's disposed
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function DisposePrevious(Of TSource As IDisposable)(ByVal source As IObservable(Of PreviousCurrentPair(Of TSource))) As IObservable(Of PreviousCurrentPair(Of TSource))
        ' Each element is Previous in exactly one pair, so it is disposed once, when its successor
        ' arrives. The latest element is never disposed here.
        Return source.Do(Sub(x) If x.Previous IsNot Nothing Then x.Previous.Dispose())
    End Function

    ''' <summary>
    ''' Sample all events after the first event from the source with dueTime then finally pass on the last event
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source">Observable source</param>
    ''' <param name="dueTime">Relative time specifying how long to wait before emitting an event</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function TakeFirstAndSample(Of TSource)(ByVal source As IObservable(Of TSource), ByVal dueTime As TimeSpan) As IObservable(Of TSource)
        ' The source is subscribed twice. Take(1) emits the first item, and Sample subscribes only
        ' after that completes. Completion and errors from the source reach the subscriber.
        Return Observable.Create(Of TSource)(Function(o)
                                                 ' DistinctUntilChanged drops a sampled value that
                                                 ' equals the value emitted just before it, for
                                                 ' example the first item sampled again.
                                                 Return source.Take(1).Concat(source.Sample(dueTime)).Subscribe(o)
                                             End Function).DistinctUntilChanged()
    End Function

    ''' <summary>
    ''' image source is firing too often, so each call to our async .Process blocks it. Results get queued up. That's a problem because they're disposable and necessary. So, on each new event, dispose all the old ones that haven't been processed... and then dispose the ones that have been processed.
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <typeparam name="TResult"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SingleInflightTask(Of TSource)(ByVal source As IObservable(Of TSource),
                                                   ByVal taskFactory As Func(Of TSource, CancellationToken, Task),
                                                   Optional ByVal disposeNotEmitted As Boolean = False) As IObservable(Of Unit)
        ' The Unit overload passes no deferredDisposable, so no deferred disposal is registered.
        Return SingleInflightTask(Of TSource, Unit)(source, Async Function(x As TSource, ct As CancellationToken)
                                                                Await taskFactory.Invoke(x, ct)
                                                                Return Unit.Default
                                                            End Function, disposeNotEmitted, Nothing)

    End Function
    ''' <summary>
    ''' image source is firing too often, so each call to our async .Process blocks it. Results get queued up. That's a problem because they're disposable and necessary. So, on each new event, dispose all the old ones that haven't been processed... and then dispose the ones that have been processed.
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <typeparam name="TResult"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="selector"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SingleInflightTask(Of TSource, TResult)(ByVal source As IObservable(Of TSource),
                                                            ByVal taskFactory As Func(Of TSource, CancellationToken, Task(Of TResult)),
                                                            Optional ByVal disposeNotEmitted As Boolean = False,
                                                            Optional ByVal deferredDisposable As IDisposable = Nothing) As IObservable(Of TResult)

        ' Everything below is created per subscriber, so each subscription has its own lock,
        ' in-flight task and pending slot.
        Return Observable.Create(Of TResult)(Function(obs)
                                                 Dim cts = New CancellationDisposable
                                                 Dim lockObj = New Object

                                                 Dim currentTask As Task(Of TResult) = Nothing
                                                 Dim pending As TSource = Nothing
                                                 Dim pendingQueued As Boolean = False
                                                 Dim sourceCompleted As Boolean = False

                                                 ' Runs for every source item and again for the
                                                 ' queued item once a task finishes. There is at most
                                                 ' one task in flight, and the pending slot holds
                                                 ' only the newest item. Example: items a, b, c
                                                 ' arrive while a's task runs. Then b is replaced by
                                                 ' c, and c runs next.
                                                 Dim continueWithAction As Action(Of TSource) = Async Sub(x)
                                                                                                    Dim currentTask_ As Task(Of TResult) = Nothing
                                                                                                    Dim disposeOnNext As IDisposable = Nothing
                                                                                                    SyncLock lockObj
                                                                                                        ' Once the subscription is disposed, no new task
                                                                                                        ' starts. Later items only land in the pending slot.
                                                                                                        If currentTask Is Nothing AndAlso cts.IsDisposed = False Then

                                                                                                            ' The factory is invoked while the lock is held. Its
                                                                                                            ' synchronous part delays every other source item
                                                                                                            ' until it returns.
                                                                                                            currentTask_ = taskFactory.Invoke(x, cts.Token)
                                                                                                            currentTask = currentTask_

                                                                                                        Else

                                                                                                            ' Only the item being replaced is disposed. The item
                                                                                                            ' being stored stays alive until it is run or
                                                                                                            ' replaced. If the slot holds Nothing, TryCast
                                                                                                            ' yields Nothing and nothing is disposed.
                                                                                                            If disposeNotEmitted = True Then
                                                                                                                disposeOnNext = TryCast(pending, IDisposable)
                                                                                                            End If

                                                                                                            pending = x
                                                                                                            pendingQueued = True
                                                                                                        End If
                                                                                                    End SyncLock
                                                                                                    ' Dispose is called outside the lock so that its
                                                                                                    ' code cannot run while other source items wait on
                                                                                                    ' the lock.
                                                                                                    If disposeOnNext IsNot Nothing Then disposeOnNext.Dispose()

                                                                                                    If currentTask_ Is Nothing Then Return

                                                                                                    ' The result goes to the observer before the slot is
                                                                                                    ' cleared, so a new item arriving meanwhile is still
                                                                                                    ' queued rather than started.
                                                                                                    Await RunTaskToObserver(currentTask_, obs)

                                                                                                    Dim pending_ As TSource = Nothing
                                                                                                    Dim pendingQueued_ As Boolean = False
                                                                                                    Dim completeNow As Boolean = False

                                                                                                    SyncLock lockObj
                                                                                                        ' Clearing the task and taking the pending item
                                                                                                        ' happen under one lock, so no item can slip in
                                                                                                        ' between and start a second task.
                                                                                                        currentTask = Nothing

                                                                                                        pending_ = pending
                                                                                                        ' After unsubscription the queued item is discarded
                                                                                                        ' and no further task is started.
                                                                                                        pendingQueued_ = Not cts.IsDisposed AndAlso pendingQueued

                                                                                                        pending = Nothing
                                                                                                        pendingQueued = False
                                                                                                        completeNow = sourceCompleted AndAlso Not pendingQueued_
                                                                                                    End SyncLock
                                                                                                    If completeNow Then obs.OnCompleted()
                                                                                                    If pendingQueued_ Then
                                                                                                        ' This re-enters the same action, so the queued item
                                                                                                        ' takes the normal path and becomes the next single
                                                                                                        ' in-flight task.
                                                                                                        continueWithAction(pending_)
                                                                                                    End If
                                                                                                End Sub

                                                 ' Defers disposal of deferredDisposable until the
                                                 ' in-flight task has finished. With no task running
                                                 ' it is disposed at once.
                                                 Dim t = Sub()
                                                             Dim currentTask_ As Task(Of TResult) = Nothing
                                                             SyncLock lockObj
                                                                 currentTask_ = currentTask
                                                             End SyncLock
                                                             If currentTask_ IsNot Nothing Then
                                                                 ' ContinueWith also runs when the task faults or is
                                                                 ' cancelled, so disposal happens whatever the
                                                                 ' outcome.
                                                                 currentTask_.ContinueWith(Sub() deferredDisposable.Dispose())
                                                                 Return
                                                             End If
                                                             deferredDisposable.Dispose()
                                                         End Sub

                                                 ' Completion waits for the task in flight and the
                                                 ' queued item.
                                                 Dim onCompleted = Sub()
                                                                       Dim completeNow As Boolean
                                                                       SyncLock lockObj
                                                                           sourceCompleted = True
                                                                           completeNow = currentTask Is Nothing
                                                                       End SyncLock
                                                                       If completeNow Then obs.OnCompleted()
                                                                   End Sub

                                                 ' Disposing cts cancels the token handed to the
                                                 ' running task, and disposing the subscription stops
                                                 ' further items.
                                                 Dim disposables = New CompositeDisposable(New IDisposable() {
                                                                                cts,
                                                                                source.Subscribe(continueWithAction, AddressOf obs.OnError, onCompleted)
                                                                                   })
                                                 ' t dereferences deferredDisposable, so it is only
                                                 ' registered when one was supplied.
                                                 If deferredDisposable IsNot Nothing Then
                                                     disposables.Add(Disposable.Create(t))
                                                 End If
                                                 Return disposables
                                             End Function)

    End Function

    ''' <summary>
    ''' A faulted or cancelled task throws at Await, and that exception is sent to OnError, which
    ''' ends the observer's sequence.
    ''' </summary>
    Private Async Function RunTaskToObserver(Of TResult)(ByVal currentTask As Task(Of TResult), ByVal obs As IObserver(Of TResult)) As Task
        Try
            Dim res = Await currentTask
            If currentTask.IsCompleted Then
                obs.OnNext(res)
            End If
        Catch ex As Exception
            obs.OnError(ex)
        End Try
    End Function

    ''' <summary>
    ''' Appends the given value to the end of the source sequence
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function ConcatWith(Of TSource)(ByVal source As IObservable(Of TSource), ByVal value As TSource) As IObservable(Of TSource)
        ' The value is emitted only after the source completes. If the source errors, it is never
        ' emitted.
        Return source.Concat(Observable.Return(value))
    End Function

    ''' <summary>
    ''' Dispose all incoming events, only emitting the last event received from the source Observable when it samples
    ''' </summary>
    ''' <typeparam name="TSource"></typeparam>
    ''' <param name="source"></param>
    ''' <param name="sample"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function SampleAndDisposeNotEmitted(Of TSource As IDisposable, TSample)(ByVal source As IObservable(Of TSource), ByVal sample As IObservable(Of TSample)) As IObservable(Of TSource)
        ' Each tick of sample closes a buffer. Ticks with no new items are skipped.
        Return source.Buffer(sample).
        Where(Function(x) x.Count > 0).
        Select(Function(x)
                   ' Every item except the last in the buffer is disposed. Example: [a, b, c]
                   ' disposes a and b and emits c.
                   For i = 0 To x.Count - 1
                       If i <> x.Count - 1 Then x(i).Dispose()
                   Next
                   Return x(x.Count - 1)
               End Function)
    End Function


    ''' <summary>
    ''' Returns events from source observable while ignoing new events until current event processing is complete.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="source"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension()>
    Public Function BlockInternalUpdates(Of T)(ByVal source As IObservable(Of T)) As IObservable(Of T)
        ' The flag is per subscription and is only set while OnNext runs synchronously. Items
        ' raised back into the source from inside the downstream handler are dropped.
        Return Observable.Create(Of T)(Function(obs) As IDisposable
                                           Dim isWorking As Boolean = False
                                           Return source.Where(Function(__) isWorking = False).Subscribe(
                                               Sub(x)
                                                   isWorking = True
                                                   obs.OnNext(x)
                                                   isWorking = False
                                               End Sub)
                                       End Function)
    End Function

End Module
End Namespace
