' A model-wrapper view model that owns a disposable Updater and releases it when disposed.
Namespace MVVM
Public MustInherit Class UpdatableModelWrapperViewModel(Of T)
    Inherits ModelWrapperViewModel(Of T)
    Implements IUpdatableModelWrapper(Of T), IDisposable


    Public Property Updater As IDisposable Implements IUpdatableModelWrapper(Of T).Updater


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Updater is cleared before the old value is disposed, so a second Dispose call finds
        ' Nothing and does nothing.
        Dim theUpdater = Me.Updater
        Me.Updater = Nothing

        If theUpdater IsNot Nothing Then
            theUpdater.Dispose()
        End If
    End Sub
End Class
End Namespace
