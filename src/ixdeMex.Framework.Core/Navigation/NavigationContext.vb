' Holds a navigation type string that is fixed at construction.
Namespace Navigation
    Public Class NavigationContext
        Public Sub New(type As String)
            Me._Type = type
        End Sub

        Public ReadOnly Property Type As String


    End Class
End Namespace
