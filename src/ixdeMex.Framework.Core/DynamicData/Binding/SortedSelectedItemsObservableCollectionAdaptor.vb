' Does the same selection upkeep as the unsorted adaptor, but for sorted change sets applied
' through a SortedObservableCollectionAdaptor. Selected objects that are replaced by an Update
' change are removed from the selection first. The sorted inner adaptor then brings the target
' collection up to date. Finally the replacing objects are added back to the selection, all within
' the suspension scope from SuspendCount.
Imports ixdeMex.Framework.Core
Namespace Global.DynamicData.Binding
Public Class SortedSelectedItemsObservableCollectionAdaptor(Of TObject, TKey)


    Implements ISortedObservableCollectionAdaptor(Of TObject, TKey)

    Private ReadOnly _SelectedItems As IObservableCollection(Of TObject)
    Private ReadOnly _Adaptor As New SortedObservableCollectionAdaptor(Of TObject, TKey)(25)

    Public Sub New(selectedItems As IObservableCollection(Of TObject))

        If selectedItems Is Nothing Then
            Throw New ArgumentNullException(NameOf(selectedItems))
        End If
        _SelectedItems = selectedItems

    End Sub

    Public Sub Adapt(changes As ISortedChangeSet(Of TObject, TKey), collection As IObservableCollection(Of TObject)) Implements ISortedObservableCollectionAdaptor(Of TObject, TKey).Adapt

        Using _SelectedItems.SuspendCount
            ' Only updates whose previous object is in the selection qualify. The array fixes this
            ' set before RemoveMany changes what Contains would return.
            Dim removed As Change(Of TObject, TKey)() = changes.Where(Function(x) x.Reason = ChangeReason.Update AndAlso _SelectedItems.Contains(x.Previous.Value)).ToArray
            If removed.Length > 0 Then
                Dim toRemove As IEnumerable(Of TObject) = removed.Select(Function(x) x.Previous.Value)
                _SelectedItems.RemoveMany(toRemove)
            End If
            ' The selection holds neither the old nor the new object while the sorted adaptor
            ' rewrites the collection.
            _Adaptor.Adapt(changes, collection)
            If removed.Length > 0 Then
                ' For example, if key 3 is updated from B to B2 while B is selected, then after
                ' this call B2 is selected and B is not.
                Dim toAdd = removed.Select(Function(x) x.Current)
                _SelectedItems.AddRange(toAdd)
            End If
        End Using

    End Sub

End Class
End Namespace
