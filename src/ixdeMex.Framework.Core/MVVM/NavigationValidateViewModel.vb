' Combines validation with navigation. A NavigationManager is created for this instance, with the
' view model itself passed in. The manager's request stream is re-exposed as WhenNavigateRequested
' for whoever handles navigation.
Imports ixdeMex.Framework.Core.Navigation
Imports System.Reactive

Namespace MVVM
Public Class NavigationValidateViewModel
   Inherits ValidateViewModel
   Implements INavigate, INavigationManager

#Region "Fields"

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

End Class
End Namespace
