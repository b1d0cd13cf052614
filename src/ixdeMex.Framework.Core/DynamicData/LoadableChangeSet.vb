' A shared generic factory that takes a load function, a function that receives an ISourceCache
' and returns an Action, and a key selector. It is typed to return loadable change sets.
Imports ixdeMex.Framework.Core
Imports System
Imports System.Collections.Generic
Imports System.Reactive.Disposables
Imports DynamicData

Namespace Global.DynamicData
Public NotInheritable Class LoadableChangeSet
    Public Shared Function Create(Of TObject, TKey)(loadFactory As Func(Of IEnumerable(Of TObject)), subscribe As Func(Of ISourceCache(Of TObject, TKey), Action), keySelector As Func(Of TObject, TKey)) As IObservable(Of ILoadableChangeSet(Of TObject, TKey))
        Return Nothing
    End Function
End Class
End Namespace
