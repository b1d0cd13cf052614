' Exposes a read-only integer position, Order, for implementers.
Namespace MVVM

    Public Interface IOrderable
        ReadOnly Property Order As Integer
    End Interface

End Namespace
