Namespace Data

    ''' <summary>
    ''' represents an object that can contain items
    ''' </summary>
    Public Interface IHasItems

        ''' <summary>
        ''' indicates whether this object has items
        ''' </summary>
        ReadOnly Property HasItems As Boolean

    End Interface

End Namespace
