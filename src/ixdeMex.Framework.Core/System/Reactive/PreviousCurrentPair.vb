Namespace Global.System.Reactive

    ''' <summary>
    ''' Two consecutive items of a sequence: the one before and the current one.
    ''' </summary>
    Public Class PreviousCurrentPair(Of T)

        Public Sub New(previous As T, current As T)
            Me.Previous = previous
            Me.Current = current
        End Sub

        Public ReadOnly Property Previous As T
        Public ReadOnly Property Current As T

    End Class

End Namespace
