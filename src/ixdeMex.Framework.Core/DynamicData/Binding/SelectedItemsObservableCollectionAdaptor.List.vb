' Applies DynamicData list change sets to a bound collection while keeping a separate
' selected-items collection in step with replacements. For each Replace change whose old item is
' currently selected, the old item is removed from the selection before the change set is applied,
' and the new item is added after it. As a result, a replaced item stays selected under its new
' value. Count notifications on the selection are suspended for the whole update.
Imports ixdeMex.Framework.Core
Imports DynamicData

Namespace Global.DynamicData.Binding
    Public Class SelectedItemsObservableCollectionAdaptor(Of TObject)
        Implements IChangeSetAdaptor(Of TObject)

        ''' <summary>
        ''' The selection is kept in a separate collection, and this class alters it only for
        ''' Replace changes.
        ''' </summary>
        Private ReadOnly _SelectedItems As IObservableCollection(Of TObject)
        ''' <summary>
        ''' The wrapped adaptor does the actual updating of the bound collection.
        ''' </summary>
        Private ReadOnly _Adaptor As ObservableCollectionAdaptor(Of TObject)

        Public Sub New(collection As IObservableCollection(Of TObject),
                       selectedItems As IObservableCollection(Of TObject),
                       Optional refreshThreshold As Integer = 25)
            If collection Is Nothing Then
                Throw New ArgumentNullException("collection")
            End If
            If selectedItems Is Nothing Then
                Throw New ArgumentNullException("selectedItems")
            End If
            _SelectedItems = selectedItems
            ' refreshThreshold is passed unchanged to the inner adaptor, with 25 as the default.
            _Adaptor = New ObservableCollectionAdaptor(Of TObject)(collection, refreshThreshold)
        End Sub

        Public Sub Adapt(changes As IChangeSet(Of TObject)) Implements IChangeSetAdaptor(Of TObject).Adapt
            Using _SelectedItems.SuspendCount()
                ' Only Replace changes whose previous value is currently selected count as
                ' replacements. They are collected before the collection is updated.
                Dim replacedItems = changes.Where(Function(x) x.Reason = ListChangeReason.Replace AndAlso _SelectedItems.Contains(x.Item.Previous.Value)).ToArray()

                If replacedItems.Length > 0 Then
                    _SelectedItems.RemoveMany(replacedItems.Select(Function(x) x.Item.Previous.Value))
                End If

                ' The bound collection is updated between the removal and the re-adding, so the
                ' selection never holds an item that has already been replaced.
                _Adaptor.Adapt(changes)

                If replacedItems.Length > 0 Then
                    ' For example, if selected item A is replaced by B, the selection loses A and
                    ' gains B, and unselected replacements leave it unchanged.
                    _SelectedItems.AddRange(replacedItems.Select(Function(x) x.Item.Current))
                End If
            End Using
        End Sub

    End Class
End Namespace
