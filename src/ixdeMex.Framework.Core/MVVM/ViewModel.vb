' A base view model with a bindable Notification property. Assignments go through SetValue, so
' bindings are told through PropertyChanged when the message is replaced.
Imports ixdeMex.Framework.Core.Data

Namespace MVVM
''' <summary>
'''    ViewModel
''' </summary>
Public Class ViewModel
   Inherits NotificationObject
   Implements INotifier

#Region "Fields"

   Private _Notification As NotificationMessage

#End Region

#Region "Properties"

   Public Property Notification As NotificationMessage Implements INotifier.Notification
      Get
         Return _Notification
      End Get
      Set(value As NotificationMessage)
         SetValue(_Notification, value)
      End Set
   End Property

#End Region
End Class
End Namespace
