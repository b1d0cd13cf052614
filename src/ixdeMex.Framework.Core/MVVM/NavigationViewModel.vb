' A disposable view model owns a NavigationManager built with itself. Derived classes publish
' requests with Navigate, and listeners read them from WhenNavigateRequested, which forwards the
' manager's stream.
Imports ixdeMex.Framework.Core.Navigation
Imports System.Reactive

Namespace MVVM
Public Class NavigationViewModel
   Inherits DisposableViewModel
   Implements INavigate, INavigationManager

#Region "Fields"

   ''' <summary>
   ''' As a field initializer, this runs before any constructor body of this class, so Me is handed
   ''' to the manager while the object is still being constructed.
   ''' </summary>
   Private _Navigation As New NavigationManager(Me)

#End Region

#Region "Properties"

   Protected ReadOnly Property Navigation As NavigationManager Implements INavigationManager.Navigation
      Get
         Return _Navigation
      End Get
   End Property

   Public ReadOnly Property WhenNavigateRequested As IObservable(Of NavigationRequest) Implements INavigationManager.WhenNavigateRequested
      Get
         Return Navigation.WhenNavigateRequested
      End Get
   End Property

#End Region

   ''' <summary>
   ''' Publishes request through this view model's navigation manager.
   ''' </summary>
   Protected Sub Navigate(request As NavigationRequest)
      Navigation.Navigate(request)
   End Sub

End Class
End Namespace
