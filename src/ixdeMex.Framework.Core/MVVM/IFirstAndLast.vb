' Marks whether an item is first or last in its sequence; both flags are settable.
Namespace MVVM
Public Interface IFirstAndLast

    Property IsFirst() As Boolean

    Property IsLast() As Boolean

End Interface
End Namespace
