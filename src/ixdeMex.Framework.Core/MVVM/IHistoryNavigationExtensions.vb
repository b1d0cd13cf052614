Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Utilities
Imports System.Reactive
Imports System.Reactive.Linq

Namespace MVVM
Public Module IHistoryNavigationExtensions
    ''' <summary>
    ''' Binds a property of the target to the current item of the navigation-history in both directions.
    ''' </summary>
    ''' <param name="source">The source of the navigation-history.</param>
    ''' <param name="target">The target of the binding.</param>
    ''' <param name="propertyExpression">An expression that gets the backing property of the binding.</param>
    ''' <returns>The source.</returns>
    <Runtime.CompilerServices.Extension>
    Public Function UseSelectedItem(Of TSource, TTarget As ComponentModel.INotifyPropertyChanged)(source As IHistoryNavigation(Of TSource), target As TTarget, propertyExpression As Expression(Of Func(Of TTarget, TSource))) As IHistoryNavigation(Of TSource)
        Dim valueSetter = PropertyHelper.GetValueSetter(propertyExpression)

        ' The target's current value is pushed to ViewItem at once, then again on each change.
        target.WhenPropertyValueChanged(propertyExpression).
            Subscribe(Sub(x) source.ViewItem(x)).DisposeWith(source.Disposables)
        ' After each navigation the target property is set to the history's current item. Both
        ' subscriptions end when source.Disposables is disposed.
        source.WhenNavigated.
            Subscribe(Sub(x) valueSetter(target, source.Current)).DisposeWith(source.Disposables)

        Return source
    End Function
End Module
End Namespace
