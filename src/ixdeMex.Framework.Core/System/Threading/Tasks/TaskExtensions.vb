' Extension helpers for tasks. One runs a continuation that passes on a single fault, one gathers
' results, some map results after awaiting, and one wraps an async action with busy-state
' callbacks. The mapping helpers await the source task and then apply a selector. The wrapper
' returns a new function and does nothing until that function is invoked.
Imports ixdeMex.Framework.Core
Imports System.Runtime.CompilerServices

Namespace Global.System.Threading.Tasks
Public Module TaskExtensions

    <Extension()>
    Public Function ContinueOnCompletition(Of TResult)(ByVal target As Task(Of TResult), continuationAction As Action(Of Task(Of TResult))) As Task

        ' ContinueWith runs this lambda whatever state the target finishes in, and the returned
        ' task faults if the lambda throws.
        Return target.ContinueWith(
            Sub(t)
                ' A canceled task has no Exception, so continuationAction still runs for it.
                If t.Exception IsNot Nothing Then
                    ' Single rethrows the only inner exception; if there are several, Single
                    ' itself throws InvalidOperationException.
                    Throw t.Exception.InnerExceptions.Single
                End If
                continuationAction(t)
            End Sub)

    End Function

    <Extension()>
    Public Function WhenAll(Of T)(source As IEnumerable(Of Task(Of T))) As Task(Of T())
        ' The result array keeps the order of the source sequence.
        Return Task.WhenAll(source)
    End Function

    <Extension()>
    Public Async Function SelectAsync(Of TResult, TSelector)(target As Task(Of TResult), selector As Func(Of TResult, TSelector)) As Task(Of TSelector)

        ' Inside an Async function this exception faults the returned task rather than being
        ' thrown to the caller, and the target is never awaited.
        If selector Is Nothing Then Throw New ArgumentNullException("selector")
        Dim x = Await target
        Return selector(x)

    End Function

    <Extension()>
    Public Async Function SelectManyAsync(Of TResult, TSelector)(target As Task(Of IEnumerable(Of TResult)), selector As Func(Of TResult, TSelector)) As Task(Of IEnumerable(Of TSelector))

        If selector Is Nothing Then Throw New ArgumentNullException("selector")
        Dim x = Await target
        ' Select is deferred, so the selector runs only when the returned sequence is enumerated,
        ' and again on each enumeration.
        Return x.Select(Function(x_) selector(x_))

    End Function

    <Extension()>
    Public Async Function SelectManyAsync(Of TResult, TSelector)(target As Task(Of List(Of TResult)), selector As Func(Of TResult, TSelector)) As Task(Of IEnumerable(Of TSelector))

        If selector Is Nothing Then Throw New ArgumentNullException("selector")
        Dim x = Await target
        ' As in the overload above, mapping is lazy over the awaited list.
        Return x.Select(Function(x_) selector(x_))

    End Function

    ''' <summary>
    ''' Wraps the asynchronous action so that isExecuting is called with True before it starts and
    ''' with False when it ends, also when it fails.
    ''' </summary>
    <Extension>
    Public Function AsyncWithIsExecuting(action As Func(Of Task), isExecuting As Action(Of Boolean)) As Func(Of Task)
        ' Each call of the returned function raises its own True and False pair.
        Return Async Function()
                   isExecuting(True)
                   Try
                       Await action()
                   Finally
                       isExecuting(False)
                   End Try
               End Function
    End Function

End Module
End Namespace
