Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace MVVM

    ''' <summary>
    ''' Keeps event handlers per source without keeping their targets alive: a handler whose target
    ''' was collected is dropped. One table per closed type (source, handler and argument types).
    ''' </summary>
    Public Class WeakEventManager(Of TSource As Class, THandler As Class, TArgs)

        ''' <summary>
        ''' The table holds each source weakly, so a collected source drops its handler list with
        ''' it. Because the field is Shared in a generic class, each closed combination of TSource,
        ''' THandler and TArgs gets its own table.
        ''' </summary>
        Private Shared ReadOnly _Handlers As New ConditionalWeakTable(Of TSource, List(Of WeakHandler))

        ''' <summary>
        ''' THandler must be a delegate type at run time, since the cast below throws
        ''' InvalidCastException otherwise; a Nothing handler is ignored, but a Nothing source
        ''' throws.
        ''' </summary>
        Public Shared Sub [AddHandler](source As TSource, handler As THandler)
            If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
            If handler Is Nothing Then Return
            Dim list = _Handlers.GetOrCreateValue(source)
            SyncLock list
                ' A multicast handler is split into its single delegates, so each target is
                ' tracked and collected on its own; adding the same handler twice stores two
                ' entries.
                For Each d As [Delegate] In DirectCast(CObj(handler), [Delegate]).GetInvocationList()
                    list.Add(New WeakHandler(d))
                Next
            End SyncLock
        End Sub

        Public Shared Sub [RemoveHandler](source As TSource, handler As THandler)
            ' Unlike AddHandler, a Nothing source or a source never registered is silently
            ' ignored.
            If source Is Nothing OrElse handler Is Nothing Then Return
            Dim list As List(Of WeakHandler) = Nothing
            If Not _Handlers.TryGetValue(source, list) Then Return
            SyncLock list
                For Each d As [Delegate] In DirectCast(CObj(handler), [Delegate]).GetInvocationList()
                    ' Only the first matching entry is removed for each delegate, so a handler
                    ' added twice needs two removals.
                    Dim index = list.FindIndex(Function(x) x.Matches(d))
                    If index >= 0 Then list.RemoveAt(index)
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' Calls the live handlers of source with (source, args), in the order they were added.
        ''' </summary>
        Public Shared Sub DeliverEvent(source As TSource, args As TArgs)
            Dim list As List(Of WeakHandler) = Nothing
            If source Is Nothing OrElse Not _Handlers.TryGetValue(source, list) Then Return
            Dim live As WeakHandler()
            SyncLock list
                ' Dead entries are pruned only here, under the same lock that guards additions and
                ' removals.
                list.RemoveAll(Function(x) Not x.IsAlive)
                ' Handlers run on this copy outside the lock, so a handler can add or remove
                ' handlers of the same source without changing the list being enumerated; such
                ' changes take effect on the next delivery.
                live = list.ToArray()
            End SyncLock
            ' An exception from one handler ends the loop, so the handlers after it are not called
            ' for this delivery.
            For Each handler In live
                handler.Invoke(source, args)
            Next
        End Sub

        Private NotInheritable Class WeakHandler

            Private ReadOnly _Target As WeakReference
            Private ReadOnly _Method As MethodInfo

            Public Sub New(handler As [Delegate])
                ' Only the target is held weakly; a static handler has no target, leaves _Target
                ' as Nothing and so always counts as alive.
                If handler.Target IsNot Nothing Then _Target = New WeakReference(handler.Target)
                _Method = handler.Method
            End Sub

            Public ReadOnly Property IsAlive As Boolean
                Get
                    Return _Target Is Nothing OrElse _Target.IsAlive
                End Get
            End Property

            Public Function Matches(handler As [Delegate]) As Boolean
                ' A static entry matches only a delegate without a target; an instance entry
                ' matches only the same method on the very same object.
                Return _Method = handler.Method AndAlso If(_Target Is Nothing, handler.Target Is Nothing, _Target.Target Is handler.Target)
            End Function

            Public Sub Invoke(sender As Object, args As Object)
                ' Reading the target into a local keeps it alive for the call; if it was collected
                ' after pruning, the call is skipped.
                Dim target = _Target?.Target
                If _Target IsNot Nothing AndAlso target Is Nothing Then Return
                Try
                    _Method.Invoke(target, {sender, args})
                Catch ex As TargetInvocationException
                    ' Reflection wraps a handler's exception in TargetInvocationException;
                    ' rethrowing the inner one through ExceptionDispatchInfo gives callers the
                    ' handler's own exception with its original stack trace.
                    Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                End Try
            End Sub

        End Class

    End Class

End Namespace
