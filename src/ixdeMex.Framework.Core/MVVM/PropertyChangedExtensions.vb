' Turns INotifyPropertyChanged events into Rx observables. Name-based streams only filter raw
' PropertyChanged events by property name. Value-based streams emit a starting value and then
' re-read the property after each matching event. Nested chains such as x => x.A.B subscribe at
' each level and switch to the new child object whenever a parent changes, so the stream follows
' the latest object. The null and empty helpers map those value streams to booleans.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Utilities
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace MVVM
Public Module PropertyChangedExtensions

    <Extension()>
    Public Function WhenAnyPropertyChanged(Of T As INotifyPropertyChanged)(ByVal source As T, ParamArray propertyExpression As Expression(Of Func(Of T, Object))()) As IObservable(Of EventPattern(Of PropertyChangedEventArgs))
        ' With no expressions, propertyNames stays Nothing, and WhenPropertyChangedByName then
        ' applies no filter, so every change passes.
        Dim propertyNames() As String = Nothing
        If propertyExpression.Length > 0 Then
            propertyNames = propertyExpression.Select(Function(x) PropertyHelper.ExtractPropertyName(x, False)).ToArray
        End If
        Return WhenPropertyChangedByName(source, propertyNames)
    End Function

    <Extension()>
    Public Function WhenPropertyChangedByName(Of T As INotifyPropertyChanged)(source As T, ParamArray propertyNames() As String) As IObservable(Of EventPattern(Of PropertyChangedEventArgs))
        ' FromEventPattern attaches the handler on each subscription and removes it when that
        ' subscription is disposed, so nothing listens until someone subscribes.
        Dim result = Observable.FromEventPattern(Of PropertyChangedEventHandler, PropertyChangedEventArgs)(Sub(x) AddHandler source.PropertyChanged, x, Sub(x) RemoveHandler source.PropertyChanged, x)
        If Not propertyNames Is Nothing AndAlso propertyNames.Length > 0 Then
            ' An event raised with a Nothing or empty PropertyName is dropped here unless that
            ' exact value is in the list.
            result = result.Where(Function(x) propertyNames.Contains(x.EventArgs.PropertyName))
        End If
        Return result
    End Function

    <Extension>
    Public Function WhenPropertyValueChanged(Of TSource As INotifyPropertyChanged, TValue)(source As TSource, propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of TValue)
        Return GetPropertyValueChanged(source, propertyExpression)
    End Function

    <Extension>
    Public Function WhenPropertyValueChanged(Of TSource As INotifyPropertyChanged, TValue1, TValue2, TValue)(source As TSource, propertyExpression As Expression(Of Func(Of TSource, TValue1)), propertyExpression2 As Expression(Of Func(Of TSource, TValue2)), valueFactory As Func(Of TValue1, TValue2, TValue)) As IObservable(Of TValue)
        Dim valueObservable = GetPropertyValueChanged(Of TSource, TValue1)(source, propertyExpression)
        Dim valueObservable2 = GetPropertyValueChanged(Of TSource, TValue2)(source, propertyExpression2)
        ' CombineLatest waits until both streams have produced a value, then applies valueFactory
        ' on every later change from either side. DistinctUntilChanged drops a result that equals
        ' the previous one. For example, if factory(1, "a") gives "1a" and property 1 is raised
        ' again with the same value, nothing is emitted.
        Return Observable.DistinctUntilChanged(Observable.CombineLatest(valueObservable, valueObservable2, valueFactory))
    End Function

    Private Function GetPropertyValueChanged(Of TSource As INotifyPropertyChanged, TValue)(source As TSource, propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of TValue)
        ' The result is the first link of the chain, with each deeper property reached through
        ' Child.
        Dim name As PropertyTargetV2 = PropertyHelper.ExtractPropertyChain(propertyExpression)
        If name.Child Is Nothing Then
            Dim valueGetter = propertyExpression.Compile
            Return Observable.FromEventPattern(Of PropertyChangedEventHandler, PropertyChangedEventArgs)(Sub(x) AddHandler source.PropertyChanged, x, Sub(x) RemoveHandler source.PropertyChanged, x).
            Where(Function(x) x.EventArgs.PropertyName = name.PropertyName).
            Select(Function(x) valueGetter(source)).StartWith(valueGetter(source))
        Else
            ' In the chain case, o first emits the root-level property value and then becomes one
            ' level deeper on each pass of the loop.
            Dim o = GetPropertyObservable(source, name)
            While name.Child IsNot Nothing
                ' child is copied because name moves on after this line, and the lambda runs
                ' later; if the lambda captured name, every level would read the last link.
                Dim child = name.Child
                ' Switch drops the subscription to the old parent's child stream when a new parent
                ' arrives. A parent of Nothing maps to Empty, so the stream stays silent until a
                ' non-null parent appears. For example, with x => x.Order.Customer, replacing
                ' Order removes the handler on the old Order and listens to the new Order's
                ' Customer.
                o = o.Select(Function(x) If(x Is Nothing, Observable.Empty(Of Object), GetPropertyObservable(x, child))).Switch
                name = name.Child
            End While
            ' Values arrive boxed as Object, so each one is cast back to TValue here.
            Return o.Cast(Of TValue)
        End If
    End Function

    Private Function GetPropertyObservable(source As Object, prop As PropertyTargetV2) As IObservable(Of Object)
        ' An intermediate chain value that does not implement INotifyPropertyChanged throws here,
        ' inside Select, so the resulting stream ends with an error.
        If Not TypeOf source Is INotifyPropertyChanged Then Throw New Exception("source does not implement INotifyPropertyChanged")
        Dim _source As INotifyPropertyChanged = source
        Dim valueGetter = PropertyHelper.GetValueGetter(prop.PropertyInfo)
        Return Observable.FromEventPattern(Of PropertyChangedEventHandler, PropertyChangedEventArgs)(Sub(x) AddHandler _source.PropertyChanged, x, Sub(x) RemoveHandler _source.PropertyChanged, x).
        Where(Function(x) x.EventArgs.PropertyName = prop.PropertyName).
        Select(Function(x) valueGetter(source)).StartWith(valueGetter(source))
    End Function

    <Extension>
    Public Function WhenPropertyIsNull(Of TSource As {Class, INotifyPropertyChanged}, TValue)(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of Boolean)
        ' Emits a Boolean for the starting value and for each change, with no distinct filter, so
        ' repeated equal results are possible.
        Return source.WhenPropertyValueChanged(propertyExpression).Select(Function(x) x Is Nothing)
    End Function

    <Extension>
    Public Function WhenPropertyIsNotNull(Of TSource As {Class, INotifyPropertyChanged}, TValue)(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, TValue))) As IObservable(Of Boolean)
        Return source.WhenPropertyValueChanged(propertyExpression).Select(Function(x) x IsNot Nothing)
    End Function

    <Extension>
    Public Function WhenPropertyIsNotNullOrEmpty(Of TSource As {Class, INotifyPropertyChanged})(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, String))) As IObservable(Of Boolean)
        Return source.WhenPropertyValueChanged(propertyExpression).Select(Function(x) Not String.IsNullOrEmpty(x))
    End Function

    <Extension>
    Public Function WhenPropertyIsNotNullOrEmpty(Of TSource As {Class, INotifyPropertyChanged})(ByVal source As TSource, ByVal propertyExpression As Expression(Of Func(Of TSource, IEnumerable))) As IObservable(Of Boolean)
        ' Any stops at the first element. This is re-evaluated only when the owner raises
        ' PropertyChanged for this property, so adding items to the same collection instance does
        ' not by itself emit a new value.
        Return source.WhenPropertyValueChanged(propertyExpression).Select(Function(x) x IsNot Nothing AndAlso x.Cast(Of Object).Any)
    End Function
End Module
End Namespace
