Imports System.Reactive.Linq
Imports System.Reactive.Subjects

Namespace Global.DynamicData

Public Module ChangeSetExtensions

    ''' <summary>
    ''' Passes the change sets on and sets loadedSignal to a sequence that emits once, when the first
    ''' change set has passed, or at once when the cache the changes come from is empty (an empty
    ''' cache sends no first change set). Late subscribers to loadedSignal still get the signal.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function WhenLoaded(Of TObject, TKey, TCacheObject, TCacheKey)(source As IObservable(Of IChangeSet(Of TObject, TKey)), cache As IObservableCache(Of TCacheObject, TCacheKey), ByRef loadedSignal As IObservable(Of Unit)) As IObservable(Of IChangeSet(Of TObject, TKey))
        Dim loaded As New AsyncSubject(Of Unit)
        loadedSignal = loaded.AsObservable()
        Return Observable.Defer(Function()
                                    If cache.Count = 0 Then SignalLoaded(loaded)
                                    Return source.Do(Sub(x) SignalLoaded(loaded))
                                End Function)
    End Function

    Private Sub SignalLoaded(loaded As AsyncSubject(Of Unit))
        loaded.OnNext(Unit.Default)
        loaded.OnCompleted()
    End Sub

End Module

End Namespace
