Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM
Imports ixdeMex.Framework.Core.Navigation

Namespace Global.System.Reactive

    ''' <summary>
    ''' Steps over pairs of consecutive items made by PairWithPrevious.
    ''' </summary>
    Public Module PreviousCurrentPairExtensions

        ''' <summary>
        ''' The same pairs with both items as TResult; an item of another type becomes Nothing.
        ''' </summary>
        <Runtime.CompilerServices.Extension>
        Public Function [TryCast](Of TSource, TResult As Class)(source As IObservable(Of PreviousCurrentPair(Of TSource))) As IObservable(Of PreviousCurrentPair(Of TResult))
            Return source.Select(Function(x) New PreviousCurrentPair(Of TResult)(TryCast(x.Previous, TResult), TryCast(x.Current, TResult)))
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function WhenHasPrevious(Of T)(source As IObservable(Of PreviousCurrentPair(Of T)), action As Action(Of T)) As IObservable(Of PreviousCurrentPair(Of T))
            Return source.Do(Sub(x)
                                 If x.Previous IsNot Nothing Then action(x.Previous)
                             End Sub)
        End Function

        <Runtime.CompilerServices.Extension>
        Public Function WhenHasCurrent(Of T)(source As IObservable(Of PreviousCurrentPair(Of T)), action As Action(Of T)) As IObservable(Of PreviousCurrentPair(Of T))
            Return source.Do(Sub(x)
                                 If x.Current IsNot Nothing Then action(x.Current)
                             End Sub)
        End Function

        ''' <summary>
        ''' Sets IsActive to False on each previous item that is IActivatable.
        ''' </summary>
        <Runtime.CompilerServices.Extension>
        Public Function DeactivatePrevious(Of T)(source As IObservable(Of PreviousCurrentPair(Of T))) As IObservable(Of PreviousCurrentPair(Of T))
            Return source.WhenHasPrevious(Sub(x)
                                              Dim activatable = TryCast(x, IActivatable)
                                              If activatable IsNot Nothing Then activatable.IsActive = False
                                          End Sub)
        End Function

        ''' <summary>
        ''' Calls OnNavigatedFrom on each previous item that is INavigateFrom.
        ''' </summary>
        <Runtime.CompilerServices.Extension>
        Public Function NavigateFromPrevious(Of T)(source As IObservable(Of PreviousCurrentPair(Of T))) As IObservable(Of PreviousCurrentPair(Of T))
            Return source.WhenHasPrevious(Sub(x) TryCast(x, INavigateFrom)?.OnNavigatedFrom())
        End Function

    End Module

End Namespace
