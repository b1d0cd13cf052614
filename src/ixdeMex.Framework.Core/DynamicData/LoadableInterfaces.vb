Imports DynamicData

Namespace Global.DynamicData

    ''' <summary>
    ''' represents the change set of a cache that is filled by a load
    ''' </summary>
    Public Interface ILoadableChangeSet(Of TObject, TKey)
        Inherits IChangeSet(Of TObject, TKey)

    End Interface

    ''' <summary>
    ''' represents a cache filled by a load, whose load state can be watched
    ''' </summary>
    Public Interface ILoadableObservableCache(Of TObject, TKey)
        Inherits IObservableCache(Of TObject, TKey),
                 ILoadable,
                 IDisposable

    End Interface

End Namespace
