Namespace MVVM
''' <summary>
''' Observable notifications, each carrying the model, for loading and for saving.
''' </summary>
Public Interface IModelUpdater(Of TModel)

    ''' <summary>
    ''' Sends notification of loading operation.
    ''' </summary>
    ReadOnly Property WhenLoading() As IObservable(Of TModel)

    ''' <summary>
    ''' Sends notification of saving operation.
    ''' </summary>
    ReadOnly Property WhenSaving() As IObservable(Of TModel)

End Interface
End Namespace
