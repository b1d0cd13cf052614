Namespace Data

    ''' <summary>
    ''' defined an object that can reload data on a call
    ''' </summary>
    Public Interface IReloadableData(Of T)

        ''' <summary>
        ''' Called to reload the object from the given data.
        ''' </summary>
        Sub Reload(data As T)

    End Interface

End Namespace
