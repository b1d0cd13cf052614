Imports ixdeMex.Framework.Core
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel
Imports DynamicData.Binding

Namespace Global.DynamicData.Binding
Public Module DynamicDataBindingExtensions

    ''' <summary>
    ''' Replaces the collection's contents with items, raising notifications once for the whole load
    ''' rather than per item.
    ''' </summary>
    <Extension()>
    Public Function PopulateInto(Of T)(items As IEnumerable(Of T), collection As IObservableCollection(Of T)) As IEnumerable(Of T)

        ' Suspending notifications batches the load instead of raising a change per item.
        Using collection.SuspendNotifications
            ' Load clears the existing contents before adding, unlike AddRange in AddInto, which
            ' keeps them.
            collection.Load(items)
        End Using
        ' The same sequence is returned for chaining, and enumerating it again evaluates it again.
        Return items

    End Function

    ''' <summary>
    ''' Appends items to whatever the collection already holds, with notifications suspended for the
    ''' batch, and returns the same sequence.
    ''' </summary>
    <Extension()>
    Public Function AddInto(Of T)(items As IEnumerable(Of T), collection As IObservableCollection(Of T)) As IEnumerable(Of T)

        Using collection.SuspendNotifications
            collection.AddRange(items)
        End Using
        Return items

    End Function

    ''' <summary>
    ''' Binds the sorted changes into target and keeps the owner's selected item: a selected item
    ''' still in target stays selected after the change, one that left target is unselected.
    ''' </summary>
    <Extension>
    Public Function Bind(Of TObject, TKey, TOwner)(source As IObservable(Of ISortedChangeSet(Of TObject, TKey)), target As IObservableCollection(Of TObject), owner As TOwner, selectedItem As Global.System.Linq.Expressions.Expression(Of Func(Of TOwner, TObject))) As IObservable(Of ISortedChangeSet(Of TObject, TKey))
        ' The getter and setter are compiled once per Bind call, not once per change set, because
        ' compiling expressions is costly.
        Dim getSelected = selectedItem.Compile()
        Dim setSelected = ixdeMex.Framework.Core.Utilities.PropertyHelper.CreateSetter(selectedItem).Compile()
        ' Defer gives each subscription its own selected variable, so separate subscribers never
        ' overwrite one another's snapshot.
        Return Global.System.Reactive.Linq.Observable.Defer(Function()
                                                                Dim selected As TObject = Nothing
                                                                ' The Do runs before Bind applies the change to
                                                                ' target, so selected holds the owner's selection as
                                                                ' it was before that change.
                                                                Dim bound = Global.System.Reactive.Linq.Observable.Do(source, Sub(x) selected = getSelected(owner)).Bind(target, New BindingOptions(0))
                                                                Return Global.System.Reactive.Linq.Observable.Do(bound, Sub(x)
                                                                                                                             ' When nothing was selected before the change, there
                                                                                                                             ' is nothing to restore or clear.
                                                                                                                             If selected Is Nothing Then Return
                                                                                                                             Dim current = getSelected(owner)
                                                                                                                             If target.Contains(selected) Then
                                                                                                                                 ' The item survived the change but the owner's
                                                                                                                                 ' selection moved away from it during the update, so
                                                                                                                                 ' it is set back.
                                                                                                                                 If Not Object.Equals(current, selected) Then setSelected(owner, selected)
                                                                                                                             ElseIf Object.Equals(current, selected) Then
                                                                                                                                 ' The selection is cleared only while it still
                                                                                                                                 ' points at the removed item, so a selection the
                                                                                                                                 ' owner has meanwhile changed is left alone.
                                                                                                                                 setSelected(owner, Nothing)
                                                                                                                             End If
                                                                                                                         End Sub)
                                                            End Function)
    End Function

End Module
End Namespace
