Namespace MVVM

    ''' <summary>
    ''' defines a loadable object
    ''' </summary>
    Public Interface ILoadable

        ''' <summary>
        ''' defines if the object is in loading state
        ''' </summary>
        ''' <returns></returns>
        Property IsLoading As Boolean

        ''' <summary>
        ''' defines if the object is loaded
        ''' </summary>
        ''' <returns></returns>
        Property IsLoaded As Boolean

    End Interface

End Namespace
