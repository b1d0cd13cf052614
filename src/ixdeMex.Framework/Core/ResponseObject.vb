' Pairs a typed result with an exception so a call can return either outcome.
Namespace Core


    Public Class ResponseObject(Of ResponseType)
        Public Property Response As ResponseType
        Public Property Ex As Exception
    End Class

End Namespace
