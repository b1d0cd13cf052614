Imports ixdeMex.Framework.Core
Imports System.Runtime.CompilerServices
Imports System.Collections.ObjectModel
Imports DynamicData.Binding

Namespace Global.DynamicData.Binding
Public Module DynamicDataBindingExtensions

    <Extension()>
    Public Function PopulateInto(Of T)(items As IEnumerable(Of T), collection As IObservableCollection(Of T)) As IEnumerable(Of T)

        ' Suspending notifications batches the load instead of raising a change per item.
        Using collection.SuspendNotifications
            collection.Load(items)
        End Using
        ' The same sequence is returned for chaining, and enumerating it again evaluates it again.
        Return items

    End Function

    <Extension()>
    Public Function AddInto(Of T)(items As IEnumerable(Of T), collection As IObservableCollection(Of T)) As IEnumerable(Of T)

        Using collection.SuspendNotifications
            collection.AddRange(items)
        End Using
        Return items

    End Function

End Module
End Namespace
