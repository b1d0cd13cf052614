' Immutable record of one navigation step: the previous value, the current value, and whether
' activating the current one succeeded. NavigateAndActivate emits one of these for each pair.
Namespace Navigation
    Public Structure NavigationInfo(Of T)
        Public ReadOnly Property Previous As T
        Public ReadOnly Property Current As T
        Public ReadOnly Property SuccessfullyNavigated As Boolean

        Public Sub New(previous As T, current As T, successfullyNavigated As Boolean)
            Me.Previous = previous
            Me.Current = current
            Me.SuccessfullyNavigated = successfullyNavigated
        End Sub
    End Structure
End Namespace
