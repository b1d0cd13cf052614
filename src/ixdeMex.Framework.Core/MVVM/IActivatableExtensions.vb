' Keeps a child's IsActive flag in step with its owner's. Whenever the owner's flag or the child
' reference changes, the flag is pushed to the child and emitted again, but only while the
' returned observable is subscribed.
Imports System.Reactive.Linq
Imports System.Runtime.CompilerServices
Imports System.Linq.Expressions
Imports DynamicData.Binding

Namespace MVVM

Public Module IActivatableExtensions

    <Extension>
    Public Function PropogateIsActive(Of TSource As IActivatable, TProperty As IActivatable)(source As TSource, propertyAccessor As Expression(Of Func(Of TSource, TProperty))) As IObservable(Of Boolean)
        Return source _
            .WhenValueChanged(Function(x) x.IsActive) _
            .CombineLatest(source.WhenValueChanged(propertyAccessor), Function(isActive, target)
                               ' A null child is skipped, and the owner's flag is still emitted.
                               If target IsNot Nothing Then target.IsActive = isActive
                               Return isActive
                           End Function)
    End Function

End Module
End Namespace
