Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports System.Threading.Tasks

Namespace Utilities
Public Module ProcessExtensions

    ''' <summary>
    ''' Kills the given process. Fail-safe, will not throw if it fails (probably already dead).
    ''' </summary>
    <Extension()>
    Public Sub KillSafe(ByVal process As Process)
        ' Any exception from Kill is swallowed, so the call never throws from here.
        Try
            process.Kill
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Wait for a process to exit (async).
    ''' </summary>
    <Extension()>
    Public Async Function WaitForExitAsync(ByVal process As Process, Optional ByVal cancellationToken As CancellationToken = Nothing) As Task

        ' RunContinuationsAsynchronously keeps the awaiting code off the thread that raises Exited
        ' or cancels.
        Dim tcs As New TaskCompletionSource(Of Boolean)(TaskCreationOptions.RunContinuationsAsynchronously)

        Dim onExited As EventHandler = Sub(o, args) tcs.TrySetResult(True)
        ' Exited is raised only when EnableRaisingEvents is true.
        process.EnableRaisingEvents = True
        AddHandler process.Exited, onExited

        Try
            ' Checked after subscribing, so an exit just before the subscribe is not missed.
            If process.HasExited Then Return
            ' Cancelling makes the await throw TaskCanceledException.
            Using cancellationToken.Register(Sub() tcs.TrySetCanceled())
                Await tcs.Task.ConfigureAwait(False)
            End Using

        Finally
            ' The handler is removed on every path, including cancellation.
            RemoveHandler process.Exited, onExited
        End Try

    End Function

End Module
End Namespace
