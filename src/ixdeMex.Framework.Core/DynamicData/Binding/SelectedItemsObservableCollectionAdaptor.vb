' Keeps a separate selected-items collection in step while a change set is applied to a bound
' collection. Updates whose previous object is currently selected are found first, and those old
' objects are removed from the selection. The inner adaptor then applies the whole change set to
' the target collection. Finally the new versions of those objects are added to the selection, and
' all of this happens inside the selection's SuspendCount scope.
Imports ixdeMex.Framework.Core
Imports DynamicData.Binding

Namespace Global.DynamicData.Binding
Public Class SelectedItemsObservableCollectionAdaptor(Of TObject, TKey)


    Implements IObservableCollectionAdaptor(Of TObject, TKey)

    Private ReadOnly _SelectedItems As IObservableCollection(Of TObject)
    Private ReadOnly _Adaptor As New ObservableCollectionAdaptor(Of TObject, TKey)(25)

    Public Sub New(selectedItems As IObservableCollection(Of TObject))

        If selectedItems Is Nothing Then
            Throw New ArgumentNullException(NameOf(selectedItems))
        End If
        _SelectedItems = selectedItems

    End Sub

    Public Sub Adapt(changes As IChangeSet(Of TObject, TKey), collection As IObservableCollection(Of TObject)) Implements IObservableCollectionAdaptor(Of TObject, TKey).Adapt

        Using _SelectedItems.SuspendCount
            ' ToArray runs the filter once, before the selection is changed, so the later Length
            ' checks and both Select calls work on the same updates.
            Dim removed As Change(Of TObject, TKey)() = changes.Where(Function(x) x.Reason = ChangeReason.Update AndAlso _SelectedItems.Contains(x.Previous.Value)).ToArray
            If removed.Length > 0 Then
                Dim toRemove As IEnumerable(Of TObject) = removed.Select(Function(x) x.Previous.Value)
                _SelectedItems.RemoveMany(toRemove)
            End If
            ' The old objects leave the selection before the target collection is changed, and the
            ' new ones join it only afterwards.
            _Adaptor.Adapt(changes, collection)
            If removed.Length > 0 Then
                ' The Current object of each captured update takes the place of its previous one;
                ' for example, if key 7 is updated from A to A2 while A is selected, A2 ends up
                ' selected.
                Dim toAdd = removed.Select(Function(x) x.Current)
                _SelectedItems.AddRange(toAdd)
            End If
        End Using

    End Sub

End Class
End Namespace
