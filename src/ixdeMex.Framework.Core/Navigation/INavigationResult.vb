' Lets a navigation target hand back a typed result asynchronously.
Imports System.Threading.Tasks

Namespace Navigation

    Public Interface INavigationResult(Of T)
        Function GetResultAsync() As Task(Of T)
    End Interface

End Namespace
