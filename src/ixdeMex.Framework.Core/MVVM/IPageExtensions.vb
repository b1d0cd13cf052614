' A side-effect operator for a stream of page transitions. For each pair passed through, it marks
' the previous page inactive and the current page active, skipping either side that is Nothing,
' then forwards the pair unchanged.
Imports System.Reactive
Imports System.Reactive.Linq

Namespace MVVM
Public Module IPageExtensions

#Region "methods"

   <System.Runtime.CompilerServices.Extension()>
   Public Function SetActivePage(Of T As IPage)(ByVal source As IObservable(Of PreviousCurrentPair(Of T))) As IObservable(Of PreviousCurrentPair(Of T))
      ' Do runs only when the returned sequence is subscribed, so no page changes state before
      ' then.
      Return source.Do(New Action(Of PreviousCurrentPair(Of T))(Sub(x)
                                                                   If x.Previous IsNot Nothing Then
                                                                      x.Previous.IsActive = False
                                                                   End If
                                                                   If x.Current IsNot Nothing Then
                                                                      x.Current.IsActive = True
                                                                   End If
                                                                End Sub))
   End Function

#End Region

End Module
End Namespace
