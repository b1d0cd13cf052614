Namespace MVVM

    ''' <summary>
    ''' The page shown by a paginated list, starting at page 1.
    ''' </summary>
    Public Class PaginationViewModel
        Inherits NotificationObject

        Private _CurrentPage As Integer = 1
        Public Property CurrentPage As Integer
            Get
                Return _CurrentPage
            End Get
            Set(value As Integer)
                Me.SetValue(_CurrentPage, value)
            End Set
        End Property

    End Class

End Namespace
