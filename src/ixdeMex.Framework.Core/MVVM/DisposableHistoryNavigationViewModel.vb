' Extends history navigation so that each item reported by WhenItemRemoved is disposed, tying item
' lifetime to the history.
Imports System.Reactive

Namespace MVVM

   Public Class DisposableHistoryNavigationViewModel(Of T As {Class, IDisposable})
      Inherits HistoryNavigationViewModel(Of T)

      Public Sub New(Optional root As T = Nothing)
         MyBase.New(root)


         Me.WhenItemRemoved _
            .Subscribe(Sub(x) x.Dispose).
            DisposeWith(Me)

      End Sub

   End Class
End Namespace
