Namespace MVVM

    ''' <summary>
    ''' The outcome of one run of a <see cref="ReactiveCommand(Of TParam, TResult)"/>: its state,
    ''' and the result (Completed) or the exception (Error).
    ''' </summary>
    Public Class CommandResult(Of TResult)

        Public Sub New(state As CommandResultState, Optional result As TResult = Nothing, Optional [error] As Exception = Nothing)
            Me.State = state
            Me.Result = result
            Me.Error = [error]
        End Sub

        Public ReadOnly Property State As CommandResultState

        Public ReadOnly Property Result As TResult

        Public ReadOnly Property [Error] As Exception

    End Class

End Namespace
