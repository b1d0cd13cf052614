Namespace MVVM

    ''' <summary>
    ''' represents a view model that wraps a model
    ''' </summary>
    Public Interface IModel(Of T)

        Property Model As T

    End Interface

    ''' <summary>
    ''' represents a model wrapper whose Updater subscription keeps the wrapped model up to date
    ''' </summary>
    Public Interface IUpdatableModelWrapper(Of T)

        Property Updater As IDisposable

    End Interface

End Namespace
